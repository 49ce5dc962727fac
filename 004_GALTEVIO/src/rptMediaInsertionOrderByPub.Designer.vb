<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class rptMediaInsertionOrderByPub
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaInsertionOrderByPub))
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtUserDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtIssueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpace = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPosition = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAd = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSpace = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPosition = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPremiums = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAd = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.boxOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.lblDraft = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportInfo1 = New GrapeCity.ActiveReports.SectionReportModel.ReportInfo()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Watermark = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblVersion = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.WatermarkFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.PublicationHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStationName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClientName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.StationFax1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.shpOrderInfo = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOrderRevision = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PublicationFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotalNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtSpacePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPositionPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAdPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCancelledGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCancelledNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpacer = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPurchaseUnits = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPurchaseUnits = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPurchaseUnitsPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPremiumChanges = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRatePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtIssueDatePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblIssueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srptPremium = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.OrderHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.OrderFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtDecription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtUserDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPremiums, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDraft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderRevision, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpacePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPositionPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAdPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCancelledGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCancelledNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPurchaseUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPurchaseUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPurchaseUnitsPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiumChanges, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRatePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDatePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIssueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDecription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Height = 0.0!
        Me.Detail.Name = "Detail"
        '
        'txtUserDate1
        '
        Me.txtUserDate1.CanShrink = True
        Me.txtUserDate1.DataField = "UserDate1"
        Me.txtUserDate1.Height = 0.2!
        Me.txtUserDate1.Left = 3.555!
        Me.txtUserDate1.Name = "txtUserDate1"
        Me.txtUserDate1.OutputFormat = resources.GetString("txtUserDate1.OutputFormat")
        Me.txtUserDate1.Text = Nothing
        Me.txtUserDate1.Top = 3.224!
        Me.txtUserDate1.Width = 0.8!
        '
        'txtUserDate2
        '
        Me.txtUserDate2.CanShrink = True
        Me.txtUserDate2.DataField = "UserDate2"
        Me.txtUserDate2.Height = 0.2!
        Me.txtUserDate2.Left = 3.555!
        Me.txtUserDate2.Name = "txtUserDate2"
        Me.txtUserDate2.OutputFormat = resources.GetString("txtUserDate2.OutputFormat")
        Me.txtUserDate2.Text = Nothing
        Me.txtUserDate2.Top = 3.424!
        Me.txtUserDate2.Width = 0.8!
        '
        'txtUserDate3
        '
        Me.txtUserDate3.CanShrink = True
        Me.txtUserDate3.DataField = "UserDate3"
        Me.txtUserDate3.Height = 0.2!
        Me.txtUserDate3.Left = 3.555!
        Me.txtUserDate3.Name = "txtUserDate3"
        Me.txtUserDate3.OutputFormat = resources.GetString("txtUserDate3.OutputFormat")
        Me.txtUserDate3.Text = Nothing
        Me.txtUserDate3.Top = 3.624!
        Me.txtUserDate3.Width = 0.8!
        '
        'txtUserDate4
        '
        Me.txtUserDate4.CanShrink = True
        Me.txtUserDate4.DataField = "UserDate4"
        Me.txtUserDate4.Height = 0.2!
        Me.txtUserDate4.Left = 3.555!
        Me.txtUserDate4.Name = "txtUserDate4"
        Me.txtUserDate4.OutputFormat = resources.GetString("txtUserDate4.OutputFormat")
        Me.txtUserDate4.Text = Nothing
        Me.txtUserDate4.Top = 3.824!
        Me.txtUserDate4.Width = 0.8!
        '
        'txtUserDate5
        '
        Me.txtUserDate5.CanShrink = True
        Me.txtUserDate5.DataField = "UserDate5"
        Me.txtUserDate5.Height = 0.2!
        Me.txtUserDate5.Left = 3.555!
        Me.txtUserDate5.Name = "txtUserDate5"
        Me.txtUserDate5.OutputFormat = resources.GetString("txtUserDate5.OutputFormat")
        Me.txtUserDate5.Text = Nothing
        Me.txtUserDate5.Top = 4.024001!
        Me.txtUserDate5.Width = 0.8!
        '
        'txtUserDate6
        '
        Me.txtUserDate6.CanShrink = True
        Me.txtUserDate6.DataField = "UserDate6"
        Me.txtUserDate6.Height = 0.2!
        Me.txtUserDate6.Left = 3.555!
        Me.txtUserDate6.Name = "txtUserDate6"
        Me.txtUserDate6.OutputFormat = resources.GetString("txtUserDate6.OutputFormat")
        Me.txtUserDate6.Text = Nothing
        Me.txtUserDate6.Top = 4.224005!
        Me.txtUserDate6.Width = 0.8!
        '
        'txtIssueDate
        '
        Me.txtIssueDate.DataField = "DetailOrderDateString"
        Me.txtIssueDate.Height = 0.2!
        Me.txtIssueDate.Left = 2.197!
        Me.txtIssueDate.Name = "txtIssueDate"
        Me.txtIssueDate.OutputFormat = resources.GetString("txtIssueDate.OutputFormat")
        Me.txtIssueDate.Style = "font-size: 9.75pt; font-weight: bold"
        Me.txtIssueDate.Text = Nothing
        Me.txtIssueDate.Top = 0.02!
        Me.txtIssueDate.Width = 3.45!
        '
        'txtSpace
        '
        Me.txtSpace.DataField = "MediaPrintSpaceID"
        Me.txtSpace.Height = 0.2!
        Me.txtSpace.Left = 2.197!
        Me.txtSpace.Name = "txtSpace"
        Me.txtSpace.Text = Nothing
        Me.txtSpace.Top = 0.434!
        Me.txtSpace.Width = 3.45!
        '
        'txtRate
        '
        Me.txtRate.CanShrink = True
        Me.txtRate.DataField = "RateString"
        Me.txtRate.Height = 0.2!
        Me.txtRate.Left = 2.197!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 1.44!
        Me.txtRate.Width = 3.474!
        '
        'txtPosition
        '
        Me.txtPosition.CanShrink = True
        Me.txtPosition.DataField = "MediaPrintPositionID"
        Me.txtPosition.Height = 0.2!
        Me.txtPosition.Left = 2.197!
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Text = Nothing
        Me.txtPosition.Top = 1.824!
        Me.txtPosition.Width = 3.474!
        '
        'txtAd
        '
        Me.txtAd.CanShrink = True
        Me.txtAd.DataField = "ShortDescription"
        Me.txtAd.Height = 0.2!
        Me.txtAd.Left = 2.197!
        Me.txtAd.Name = "txtAd"
        Me.txtAd.Text = Nothing
        Me.txtAd.Top = 2.634!
        Me.txtAd.Width = 3.45!
        '
        'txtMaterials
        '
        Me.txtMaterials.CanShrink = True
        Me.txtMaterials.DataField = "DeliveryInstructions"
        Me.txtMaterials.Height = 0.2!
        Me.txtMaterials.Left = 2.197!
        Me.txtMaterials.Name = "txtMaterials"
        Me.txtMaterials.Text = Nothing
        Me.txtMaterials.Top = 3.034!
        Me.txtMaterials.Width = 3.45!
        '
        'lblSpace
        '
        Me.lblSpace.Height = 0.2!
        Me.lblSpace.Left = 0.8700001!
        Me.lblSpace.Name = "lblSpace"
        Me.lblSpace.Style = "font-weight: bold; text-align: left"
        Me.lblSpace.Text = "Space:"
        Me.lblSpace.Top = 0.43!
        Me.lblSpace.Width = 0.9790002!
        '
        'lblRate
        '
        Me.lblRate.CanShrink = True
        Me.lblRate.DataField = "RateLabel"
        Me.lblRate.Height = 0.2!
        Me.lblRate.Left = 0.86!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "font-weight: bold; text-align: left"
        Me.lblRate.Text = Nothing
        Me.lblRate.Top = 1.44!
        Me.lblRate.Width = 0.9790002!
        '
        'lblPosition
        '
        Me.lblPosition.CanShrink = True
        Me.lblPosition.DataField = "PositionLabel"
        Me.lblPosition.Height = 0.2!
        Me.lblPosition.Left = 0.8700002!
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Style = "font-weight: bold; text-align: left"
        Me.lblPosition.Text = Nothing
        Me.lblPosition.Top = 1.834!
        Me.lblPosition.Width = 0.9790002!
        '
        'lblPremiums
        '
        Me.lblPremiums.CanShrink = True
        Me.lblPremiums.DataField = "PremiumsLabel"
        Me.lblPremiums.Height = 0.2!
        Me.lblPremiums.Left = 0.8700002!
        Me.lblPremiums.Name = "lblPremiums"
        Me.lblPremiums.Style = "font-weight: bold; text-align: left"
        Me.lblPremiums.Text = Nothing
        Me.lblPremiums.Top = 2.233999!
        Me.lblPremiums.Width = 0.9790002!
        '
        'lblAd
        '
        Me.lblAd.CanShrink = True
        Me.lblAd.DataField = "AdLabel"
        Me.lblAd.Height = 0.2!
        Me.lblAd.Left = 0.8700002!
        Me.lblAd.Name = "lblAd"
        Me.lblAd.Style = "font-weight: bold; text-align: left"
        Me.lblAd.Text = Nothing
        Me.lblAd.Top = 2.634!
        Me.lblAd.Width = 0.9790002!
        '
        'lblMaterials
        '
        Me.lblMaterials.CanShrink = True
        Me.lblMaterials.DataField = "MaterialsLabel"
        Me.lblMaterials.Height = 0.2!
        Me.lblMaterials.Left = 0.8700002!
        Me.lblMaterials.Name = "lblMaterials"
        Me.lblMaterials.Style = "font-weight: bold; text-align: left"
        Me.lblMaterials.Text = Nothing
        Me.lblMaterials.Top = 3.034!
        Me.lblMaterials.Width = 0.9790002!
        '
        'txtGrossAmount
        '
        Me.txtGrossAmount.DataField = "GrossAmount"
        Me.txtGrossAmount.Height = 0.2!
        Me.txtGrossAmount.Left = 5.67!
        Me.txtGrossAmount.Name = "txtGrossAmount"
        Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
        Me.txtGrossAmount.Style = "text-align: right"
        Me.txtGrossAmount.Tag = ""
        Me.txtGrossAmount.Text = Nothing
        Me.txtGrossAmount.Top = 0.44!
        Me.txtGrossAmount.Width = 1.0!
        '
        'txtNetAmount
        '
        Me.txtNetAmount.DataField = "TotalCost"
        Me.txtNetAmount.Height = 0.2!
        Me.txtNetAmount.Left = 6.671!
        Me.txtNetAmount.Name = "txtNetAmount"
        Me.txtNetAmount.OutputFormat = resources.GetString("txtNetAmount.OutputFormat")
        Me.txtNetAmount.Style = "text-align: right"
        Me.txtNetAmount.Text = Nothing
        Me.txtNetAmount.Top = 0.44!
        Me.txtNetAmount.Width = 0.8200001!
        '
        'boxOrderNumber
        '
        Me.boxOrderNumber.Height = 0.325!
        Me.boxOrderNumber.Left = 0.0!
        Me.boxOrderNumber.Name = "boxOrderNumber"
        Me.boxOrderNumber.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New Nullable(Of Single)(9.999999!))
        Me.boxOrderNumber.Top = 0.0!
        Me.boxOrderNumber.Width = 0.8!
        '
        'lblDraft
        '
        Me.lblDraft.Height = 0.8!
        Me.lblDraft.HyperLink = Nothing
        Me.lblDraft.Left = 0.0!
        Me.lblDraft.Name = "lblDraft"
        Me.lblDraft.Style = "color: Silver; font-size: 72pt; font-weight: bold; text-align: center; vertical-a" &
    "lign: middle"
        Me.lblDraft.Text = "DRAFT"
        Me.lblDraft.Top = 0.0!
        Me.lblDraft.Visible = False
        Me.lblDraft.Width = 7.5!
        '
        'PageFooter1
        '
        Me.PageFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.ReportInfo1})
        Me.PageFooter1.Height = 0.2!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportInfo1
        '
        Me.ReportInfo1.FormatString = "Page {PageNumber} of {PageCount} on {RunDateTime}"
        Me.ReportInfo1.Height = 0.2!
        Me.ReportInfo1.Left = 0.0!
        Me.ReportInfo1.Name = "ReportInfo1"
        Me.ReportInfo1.Style = "text-align: center"
        Me.ReportInfo1.Top = 0.0!
        Me.ReportInfo1.Width = 7.5!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'Watermark
        '
        Me.Watermark.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.boxOrderNumber, Me.lblDraft, Me.lblVersion})
        Me.Watermark.DataField = "PurchaseOrderKey"
        Me.Watermark.Height = 0.8646667!
        Me.Watermark.Name = "Watermark"
        Me.Watermark.UnderlayNext = True
        '
        'lblVersion
        '
        Me.lblVersion.Height = 0.2!
        Me.lblVersion.HyperLink = Nothing
        Me.lblVersion.Left = 0.0!
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Style = "font-weight: bold; text-align: center; text-justify: auto"
        Me.lblVersion.Text = "(ORIGINAL)"
        Me.lblVersion.Top = 0.075!
        Me.lblVersion.Width = 0.8!
        '
        'WatermarkFooter
        '
        Me.WatermarkFooter.Height = 0.0!
        Me.WatermarkFooter.Name = "WatermarkFooter"
        '
        'PublicationHeader
        '
        Me.PublicationHeader.CanGrow = False
        Me.PublicationHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.lblTopLabel, Me.txtStationName, Me.txtPOAddress, Me.Label6, Me.Label7, Me.Label9, Me.Label10, Me.lblClientName, Me.txtClientName, Me.Label4, Me.Label3, Me.TextBox2, Me.TextBox3, Me.StationFax1, Me.Label30, Me.Label5, Me.TextBox4, Me.shpOrderInfo, Me.Label1, Me.txtOrderNumber, Me.Label2, Me.txtOrderRevision, Me.txtDecription})
        Me.PublicationHeader.DataField = "CompanyMediaKey"
        Me.PublicationHeader.Height = 2.415!
        Me.PublicationHeader.Name = "PublicationHeader"
        '
        'Image1
        '
        Me.Image1.Height = 1.0!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.Name = "Image1"
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.5!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.44!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-ali" &
    "gn: center; text-justify: auto; ddo-char-set: 1"
        Me.lblTopLabel.Text = "Insertion Order"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 2.0!
        '
        'txtStationName
        '
        Me.txtStationName.DataField = "StationName"
        Me.txtStationName.Height = 0.19!
        Me.txtStationName.Left = 0.0!
        Me.txtStationName.Name = "txtStationName"
        Me.txtStationName.Style = "font-size: 10pt; font-weight: bold; ddo-char-set: 1"
        Me.txtStationName.Text = Nothing
        Me.txtStationName.Top = 1.0!
        Me.txtStationName.Width = 3.312!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.75!
        Me.txtPOAddress.Left = 0.0!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.19!
        Me.txtPOAddress.Width = 3.31!
        '
        'Label6
        '
        Me.Label6.Height = 0.2!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label6.Text = ""
        Me.Label6.Top = 2.215!
        Me.Label6.Width = 0.87!
        '
        'Label7
        '
        Me.Label7.Height = 0.2!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.84!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label7.Text = "Buy Details"
        Me.Label7.Top = 2.215!
        Me.Label7.Width = 4.831!
        '
        'Label9
        '
        Me.Label9.Height = 0.2!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 5.671!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label9.Text = "Gross Amount"
        Me.Label9.Top = 2.215!
        Me.Label9.Width = 1.000005!
        '
        'Label10
        '
        Me.Label10.Height = 0.2!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 6.68!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label10.Text = "Net Amount"
        Me.Label10.Top = 2.215!
        Me.Label10.Width = 0.8200001!
        '
        'lblClientName
        '
        Me.lblClientName.Height = 0.1875!
        Me.lblClientName.HyperLink = Nothing
        Me.lblClientName.Left = 3.315!
        Me.lblClientName.Name = "lblClientName"
        Me.lblClientName.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.lblClientName.Text = "Client:"
        Me.lblClientName.Top = 1.0!
        Me.lblClientName.Width = 0.9375!
        '
        'txtClientName
        '
        Me.txtClientName.DataField = "ClientName"
        Me.txtClientName.Height = 0.188!
        Me.txtClientName.Left = 4.283!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 1.0!
        Me.txtClientName.Width = 3.157!
        '
        'Label4
        '
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 3.314!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label4.Text = "Campaign:"
        Me.Label4.Top = 1.368!
        Me.Label4.Width = 0.9375!
        '
        'Label3
        '
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 3.314!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label3.Text = "Product:"
        Me.Label3.Top = 1.188!
        Me.Label3.Width = 0.9375!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "ProductName"
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 4.283!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 1.188!
        Me.TextBox2.Width = 3.15675!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "CampaignName"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 4.283!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 1.368!
        Me.TextBox3.Width = 3.15675!
        '
        'StationFax1
        '
        Me.StationFax1.DataField = "ProjectNumber"
        Me.StationFax1.Height = 0.1875!
        Me.StationFax1.Left = 4.284!
        Me.StationFax1.Name = "StationFax1"
        Me.StationFax1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.StationFax1.Text = Nothing
        Me.StationFax1.Top = 1.558!
        Me.StationFax1.Width = 3.15675!
        '
        'Label30
        '
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 3.315!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label30.Text = "Project:"
        Me.Label30.Top = 1.558!
        Me.Label30.Width = 0.9375!
        '
        'Label5
        '
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 3.314!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label5.Text = "Worksheet:"
        Me.Label5.Top = 1.748!
        Me.Label5.Width = 0.9375!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "WorksheetName"
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 4.283!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 1.748!
        Me.TextBox4.Width = 3.15675!
        '
        'shpOrderInfo
        '
        Me.shpOrderInfo.Height = 0.457!
        Me.shpOrderInfo.Left = 4.94!
        Me.shpOrderInfo.Name = "shpOrderInfo"
        Me.shpOrderInfo.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New Nullable(Of Single)(9.999999!))
        Me.shpOrderInfo.Top = 0.3120001!
        Me.shpOrderInfo.Width = 2.5!
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.969999!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Label1.Text = "Order Number:"
        Me.Label1.Top = 0.354!
        Me.Label1.Width = 0.9375!
        '
        'txtOrderNumber
        '
        Me.txtOrderNumber.DataField = "PurchaseOrderNumber"
        Me.txtOrderNumber.Height = 0.1875!
        Me.txtOrderNumber.Left = 5.938749!
        Me.txtOrderNumber.Name = "txtOrderNumber"
        Me.txtOrderNumber.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.txtOrderNumber.Text = Nothing
        Me.txtOrderNumber.Top = 0.354!
        Me.txtOrderNumber.Width = 1.46875!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.969999!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Label2.Text = "Rev #:"
        Me.Label2.Top = 0.544!
        Me.Label2.Width = 0.9375!
        '
        'txtOrderRevision
        '
        Me.txtOrderRevision.DataField = "MediaOrderRevision"
        Me.txtOrderRevision.Height = 0.1875!
        Me.txtOrderRevision.Left = 5.939!
        Me.txtOrderRevision.Name = "txtOrderRevision"
        Me.txtOrderRevision.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.txtOrderRevision.Text = Nothing
        Me.txtOrderRevision.Top = 0.544!
        Me.txtOrderRevision.Width = 1.46875!
        '
        'PublicationFooter
        '
        Me.PublicationFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalNetAmount, Me.txtTax, Me.txtGrandTotal, Me.Label11, Me.Label12, Me.Label13})
        Me.PublicationFooter.Height = 0.6770834!
        Me.PublicationFooter.Name = "PublicationFooter"
        Me.PublicationFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'txtTotalNetAmount
        '
        Me.txtTotalNetAmount.DataField = "TotalNonTaxAmount"
        Me.txtTotalNetAmount.DistinctField = "CompanyMediaKey"
        Me.txtTotalNetAmount.Height = 0.2!
        Me.txtTotalNetAmount.Left = 6.647001!
        Me.txtTotalNetAmount.Name = "txtTotalNetAmount"
        Me.txtTotalNetAmount.OutputFormat = resources.GetString("txtTotalNetAmount.OutputFormat")
        Me.txtTotalNetAmount.Style = "text-align: right"
        Me.txtTotalNetAmount.SummaryGroup = "PublicationHeader"
        Me.txtTotalNetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalNetAmount.Text = Nothing
        Me.txtTotalNetAmount.Top = 0.0!
        Me.txtTotalNetAmount.Width = 0.8200001!
        '
        'txtTax
        '
        Me.txtTax.DataField = "SalesTaxAmount"
        Me.txtTax.Height = 0.2!
        Me.txtTax.Left = 6.647001!
        Me.txtTax.Name = "txtTax"
        Me.txtTax.OutputFormat = resources.GetString("txtTax.OutputFormat")
        Me.txtTax.Style = "text-align: right"
        Me.txtTax.Text = Nothing
        Me.txtTax.Top = 0.2!
        Me.txtTax.Width = 0.8200001!
        '
        'txtGrandTotal
        '
        Me.txtGrandTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal.Height = 0.2!
        Me.txtGrandTotal.Left = 6.647001!
        Me.txtGrandTotal.Name = "txtGrandTotal"
        Me.txtGrandTotal.OutputFormat = resources.GetString("txtGrandTotal.OutputFormat")
        Me.txtGrandTotal.Style = "text-align: right"
        Me.txtGrandTotal.Text = Nothing
        Me.txtGrandTotal.Top = 0.44!
        Me.txtGrandTotal.Width = 0.8200001!
        '
        'Label11
        '
        Me.Label11.Height = 0.2!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 5.355!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "font-weight: bold; text-align: left"
        Me.Label11.Text = "Total Net Amount:"
        Me.Label11.Top = 0.0!
        Me.Label11.Width = 1.292!
        '
        'Label12
        '
        Me.Label12.Height = 0.2!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 5.355!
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
        Me.Label13.Left = 5.355!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "font-weight: bold; text-align: left"
        Me.Label13.Text = "Grand Total:"
        Me.Label13.Top = 0.44!
        Me.Label13.Width = 1.292!
        '
        'POHeader
        '
        Me.POHeader.CanShrink = True
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtIssueDate, Me.txtSpace, Me.txtRate, Me.txtPosition, Me.txtAd, Me.txtMaterials, Me.lblSpace, Me.lblRate, Me.lblPosition, Me.lblPremiums, Me.lblAd, Me.lblMaterials, Me.txtGrossAmount, Me.txtNetAmount, Me.txtSpacePrev, Me.txtPositionPrev, Me.txtAdPrev, Me.txtCancelledGrossAmount, Me.txtCancelledNetAmount, Me.lblUserDate1, Me.txtUserDate1, Me.lblUserDate2, Me.txtUserDate2, Me.lblUserDate3, Me.txtUserDate3, Me.lblUserDate4, Me.txtUserDate4, Me.lblUserDate5, Me.txtUserDate5, Me.lblUserDate6, Me.txtUserDate6, Me.txtSpacer, Me.lblPurchaseUnits, Me.txtPurchaseUnits, Me.txtPurchaseUnitsPrev, Me.txtPremiumChanges, Me.txtRatePrev, Me.txtIssueDatePrev, Me.lblIssueDate, Me.srptPremium})
        Me.POHeader.DataField = "PurchaseOrderKey"
        Me.POHeader.Height = 4.613999!
        Me.POHeader.Name = "POHeader"
        '
        'txtSpacePrev
        '
        Me.txtSpacePrev.CanShrink = True
        Me.txtSpacePrev.DataField = "OldMediaPrintSpaceID"
        Me.txtSpacePrev.Height = 0.2!
        Me.txtSpacePrev.Left = 2.197!
        Me.txtSpacePrev.Name = "txtSpacePrev"
        Me.txtSpacePrev.Style = "font-style: italic"
        Me.txtSpacePrev.Text = Nothing
        Me.txtSpacePrev.Top = 0.6339997!
        Me.txtSpacePrev.Width = 3.474!
        '
        'txtPositionPrev
        '
        Me.txtPositionPrev.CanShrink = True
        Me.txtPositionPrev.DataField = "OldMediaPrintPositionID"
        Me.txtPositionPrev.Height = 0.2!
        Me.txtPositionPrev.Left = 2.197!
        Me.txtPositionPrev.Name = "txtPositionPrev"
        Me.txtPositionPrev.Style = "font-style: italic"
        Me.txtPositionPrev.Text = Nothing
        Me.txtPositionPrev.Top = 2.034!
        Me.txtPositionPrev.Width = 3.45!
        '
        'txtAdPrev
        '
        Me.txtAdPrev.CanShrink = True
        Me.txtAdPrev.DataField = "OldShortDescription"
        Me.txtAdPrev.Height = 0.2!
        Me.txtAdPrev.Left = 2.197!
        Me.txtAdPrev.Name = "txtAdPrev"
        Me.txtAdPrev.Style = "font-style: italic"
        Me.txtAdPrev.Text = Nothing
        Me.txtAdPrev.Top = 2.834!
        Me.txtAdPrev.Width = 3.45!
        '
        'txtCancelledGrossAmount
        '
        Me.txtCancelledGrossAmount.CanShrink = True
        Me.txtCancelledGrossAmount.DataField = "CancelledGrossAmount"
        Me.txtCancelledGrossAmount.Height = 0.2!
        Me.txtCancelledGrossAmount.Left = 5.671!
        Me.txtCancelledGrossAmount.Name = "txtCancelledGrossAmount"
        Me.txtCancelledGrossAmount.OutputFormat = resources.GetString("txtCancelledGrossAmount.OutputFormat")
        Me.txtCancelledGrossAmount.Style = "text-align: right"
        Me.txtCancelledGrossAmount.Tag = ""
        Me.txtCancelledGrossAmount.Text = Nothing
        Me.txtCancelledGrossAmount.Top = 0.6439997!
        Me.txtCancelledGrossAmount.Width = 1.0!
        '
        'txtCancelledNetAmount
        '
        Me.txtCancelledNetAmount.CanShrink = True
        Me.txtCancelledNetAmount.DataField = "CancelledTotalCost"
        Me.txtCancelledNetAmount.Height = 0.2!
        Me.txtCancelledNetAmount.Left = 6.671!
        Me.txtCancelledNetAmount.Name = "txtCancelledNetAmount"
        Me.txtCancelledNetAmount.OutputFormat = resources.GetString("txtCancelledNetAmount.OutputFormat")
        Me.txtCancelledNetAmount.Style = "text-align: right"
        Me.txtCancelledNetAmount.Text = Nothing
        Me.txtCancelledNetAmount.Top = 0.6439997!
        Me.txtCancelledNetAmount.Width = 0.8200001!
        '
        'lblUserDate1
        '
        Me.lblUserDate1.CanShrink = True
        Me.lblUserDate1.DataField = "UserDate1Label"
        Me.lblUserDate1.Height = 0.2!
        Me.lblUserDate1.Left = 0.8700001!
        Me.lblUserDate1.Name = "lblUserDate1"
        Me.lblUserDate1.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate1.Text = Nothing
        Me.lblUserDate1.Top = 3.224!
        Me.lblUserDate1.Width = 2.685!
        '
        'lblUserDate2
        '
        Me.lblUserDate2.CanShrink = True
        Me.lblUserDate2.DataField = "UserDate2Label"
        Me.lblUserDate2.Height = 0.2!
        Me.lblUserDate2.Left = 0.8700001!
        Me.lblUserDate2.Name = "lblUserDate2"
        Me.lblUserDate2.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate2.Text = Nothing
        Me.lblUserDate2.Top = 3.424!
        Me.lblUserDate2.Width = 2.685!
        '
        'lblUserDate3
        '
        Me.lblUserDate3.CanShrink = True
        Me.lblUserDate3.DataField = "UserDate3Label"
        Me.lblUserDate3.Height = 0.2!
        Me.lblUserDate3.Left = 0.8700001!
        Me.lblUserDate3.Name = "lblUserDate3"
        Me.lblUserDate3.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate3.Text = Nothing
        Me.lblUserDate3.Top = 3.624!
        Me.lblUserDate3.Width = 2.685!
        '
        'lblUserDate4
        '
        Me.lblUserDate4.CanShrink = True
        Me.lblUserDate4.DataField = "UserDate4Label"
        Me.lblUserDate4.Height = 0.2!
        Me.lblUserDate4.Left = 0.8700001!
        Me.lblUserDate4.Name = "lblUserDate4"
        Me.lblUserDate4.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate4.Text = Nothing
        Me.lblUserDate4.Top = 3.824!
        Me.lblUserDate4.Width = 2.685!
        '
        'lblUserDate5
        '
        Me.lblUserDate5.CanShrink = True
        Me.lblUserDate5.DataField = "UserDate5Label"
        Me.lblUserDate5.Height = 0.2!
        Me.lblUserDate5.Left = 0.8700001!
        Me.lblUserDate5.Name = "lblUserDate5"
        Me.lblUserDate5.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate5.Text = Nothing
        Me.lblUserDate5.Top = 4.024001!
        Me.lblUserDate5.Width = 2.685!
        '
        'lblUserDate6
        '
        Me.lblUserDate6.CanShrink = True
        Me.lblUserDate6.DataField = "UserDate6Label"
        Me.lblUserDate6.Height = 0.2!
        Me.lblUserDate6.Left = 0.8700001!
        Me.lblUserDate6.Name = "lblUserDate6"
        Me.lblUserDate6.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate6.Text = Nothing
        Me.lblUserDate6.Top = 4.224005!
        Me.lblUserDate6.Width = 2.685!
        '
        'txtSpacer
        '
        Me.txtSpacer.Height = 0.2!
        Me.txtSpacer.Left = 0.8699999!
        Me.txtSpacer.Name = "txtSpacer"
        Me.txtSpacer.OutputFormat = resources.GetString("txtSpacer.OutputFormat")
        Me.txtSpacer.Text = Nothing
        Me.txtSpacer.Top = 4.414004!
        Me.txtSpacer.Width = 0.8!
        '
        'lblPurchaseUnits
        '
        Me.lblPurchaseUnits.CanShrink = True
        Me.lblPurchaseUnits.DataField = "PurchaseUnitsLabel"
        Me.lblPurchaseUnits.Height = 0.2!
        Me.lblPurchaseUnits.Left = 0.86!
        Me.lblPurchaseUnits.Name = "lblPurchaseUnits"
        Me.lblPurchaseUnits.Style = "font-weight: bold; text-align: left"
        Me.lblPurchaseUnits.Text = Nothing
        Me.lblPurchaseUnits.Top = 1.034!
        Me.lblPurchaseUnits.Width = 1.327!
        '
        'txtPurchaseUnits
        '
        Me.txtPurchaseUnits.CanShrink = True
        Me.txtPurchaseUnits.DataField = "MediaUnitTypeID"
        Me.txtPurchaseUnits.Height = 0.2!
        Me.txtPurchaseUnits.Left = 2.197!
        Me.txtPurchaseUnits.Name = "txtPurchaseUnits"
        Me.txtPurchaseUnits.Text = Nothing
        Me.txtPurchaseUnits.Top = 1.034!
        Me.txtPurchaseUnits.Width = 3.474!
        '
        'txtPurchaseUnitsPrev
        '
        Me.txtPurchaseUnitsPrev.CanShrink = True
        Me.txtPurchaseUnitsPrev.DataField = "OldMediaUnitTypeID"
        Me.txtPurchaseUnitsPrev.Height = 0.2!
        Me.txtPurchaseUnitsPrev.Left = 2.197!
        Me.txtPurchaseUnitsPrev.Name = "txtPurchaseUnitsPrev"
        Me.txtPurchaseUnitsPrev.Style = "font-style: italic"
        Me.txtPurchaseUnitsPrev.Text = Nothing
        Me.txtPurchaseUnitsPrev.Top = 1.234!
        Me.txtPurchaseUnitsPrev.Width = 3.474!
        '
        'txtPremiumChanges
        '
        Me.txtPremiumChanges.CanShrink = True
        Me.txtPremiumChanges.DataField = "PremiumChanges"
        Me.txtPremiumChanges.Height = 0.2!
        Me.txtPremiumChanges.Left = 2.197!
        Me.txtPremiumChanges.Name = "txtPremiumChanges"
        Me.txtPremiumChanges.Style = "font-style: italic"
        Me.txtPremiumChanges.Text = Nothing
        Me.txtPremiumChanges.Top = 2.434!
        Me.txtPremiumChanges.Width = 3.45!
        '
        'txtRatePrev
        '
        Me.txtRatePrev.CanShrink = True
        Me.txtRatePrev.DataField = "OldRateString"
        Me.txtRatePrev.Height = 0.2!
        Me.txtRatePrev.Left = 2.197!
        Me.txtRatePrev.Name = "txtRatePrev"
        Me.txtRatePrev.Style = "font-style: italic"
        Me.txtRatePrev.Text = Nothing
        Me.txtRatePrev.Top = 1.624!
        Me.txtRatePrev.Width = 3.474!
        '
        'txtIssueDatePrev
        '
        Me.txtIssueDatePrev.CanShrink = True
        Me.txtIssueDatePrev.DataField = "OldDetailOrderDateString"
        Me.txtIssueDatePrev.Height = 0.2!
        Me.txtIssueDatePrev.Left = 2.197!
        Me.txtIssueDatePrev.Name = "txtIssueDatePrev"
        Me.txtIssueDatePrev.Style = "font-style: italic"
        Me.txtIssueDatePrev.Text = Nothing
        Me.txtIssueDatePrev.Top = 0.23!
        Me.txtIssueDatePrev.Width = 3.45!
        '
        'lblIssueDate
        '
        Me.lblIssueDate.Height = 0.2!
        Me.lblIssueDate.Left = 0.8700001!
        Me.lblIssueDate.Name = "lblIssueDate"
        Me.lblIssueDate.Style = "font-weight: bold; text-align: left"
        Me.lblIssueDate.Text = "Issue Date:"
        Me.lblIssueDate.Top = 0.0!
        Me.lblIssueDate.Width = 0.979!
        '
        'srptPremium
        '
        Me.srptPremium.CloseBorder = False
        Me.srptPremium.Height = 0.05699992!
        Me.srptPremium.Left = 2.187!
        Me.srptPremium.Name = "srptPremium"
        Me.srptPremium.Report = Nothing
        Me.srptPremium.ReportName = ""
        Me.srptPremium.Top = 2.234!
        Me.srptPremium.Width = 5.304!
        '
        'POFooter
        '
        Me.POFooter.Height = 0.0!
        Me.POFooter.Name = "POFooter"
        '
        'OrderHeader
        '
        Me.OrderHeader.DataField = "MediaOrderKey"
        Me.OrderHeader.Height = 0.0!
        Me.OrderHeader.Name = "OrderHeader"
        '
        'OrderFooter
        '
        Me.OrderFooter.Height = 0.0!
        Me.OrderFooter.Name = "OrderFooter"
        '
        'txtDecription
        '
        Me.txtDecription.CanShrink = True
        Me.txtDecription.DataField = "Description"
        Me.txtDecription.Height = 0.15625!
        Me.txtDecription.Left = 0.0!
        Me.txtDecription.Name = "txtDecription"
        Me.txtDecription.Style = "font-size: 9pt; ddo-char-set: 1"
        Me.txtDecription.Text = Nothing
        Me.txtDecription.Top = 1.992!
        Me.txtDecription.Width = 6.78125!
        '
        'rptMediaInsertionOrderByPub
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.56!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.OrderHeader)
        Me.Sections.Add(Me.PublicationHeader)
        Me.Sections.Add(Me.Watermark)
        Me.Sections.Add(Me.POHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.POFooter)
        Me.Sections.Add(Me.WatermarkFooter)
        Me.Sections.Add(Me.PublicationFooter)
        Me.Sections.Add(Me.OrderFooter)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font" &
            "-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtUserDate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIssueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPremiums, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDraft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVersion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrderRevision, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpacePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPositionPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAdPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCancelledGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCancelledNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPurchaseUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPurchaseUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPurchaseUnitsPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPremiumChanges, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRatePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIssueDatePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIssueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDecription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents Watermark As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents WatermarkFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents lblDraft As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents PublicationHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents PublicationFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private WithEvents lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblVersion As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtStationName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents StationFax1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label30 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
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
    Private WithEvents txtGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTax As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents ReportInfo1 As GrapeCity.ActiveReports.SectionReportModel.ReportInfo
    Private WithEvents boxOrderNumber As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtSpacePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPositionPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAdPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents shpOrderInfo As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtOrderRevision As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents OrderHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents OrderFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtCancelledGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCancelledNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpacer As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblPurchaseUnits As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPurchaseUnits As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPurchaseUnitsPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPremiumChanges As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRatePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtIssueDatePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblIssueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents srptPremium As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents txtDecription As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
