Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptBillingWorksheetFFService.
''' </summary>
Partial Public Class rptBillingWorksheetFFService
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase


#Region "ActiveReports Designer generated code"
	private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
	private lblService As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblPercentage As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblEstHrs As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblEstLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblActHrs As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblActLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblRemaining As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	private txtService As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercentage As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private txtEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private txtActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private txtRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetFFService))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtService = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblService = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPercentage = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblAmount = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstHrs = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActHrs = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRemaining = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtService, Me.txtPercentage, Me.txtAmount, Me.txtEstHrs, Me.txtEstLabor, Me.txtActHrs, Me.txtActLabor, Me.txtBilled, Me.txtRemaining})
        Me.Detail.Height = 0.1979167!
        Me.Detail.Name = "Detail"
        '
        'txtService
        '
        Me.txtService.Border.BottomColor = System.Drawing.Color.Black
        Me.txtService.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtService.Border.LeftColor = System.Drawing.Color.Black
        Me.txtService.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtService.Border.RightColor = System.Drawing.Color.Black
        Me.txtService.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtService.Border.TopColor = System.Drawing.Color.Black
        Me.txtService.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtService.DataField = "Description"
        Me.txtService.Height = 0.2!
        Me.txtService.Left = 0!
        Me.txtService.Name = "txtService"
        Me.txtService.Style = "font-size: 7pt; "
        Me.txtService.Text = Nothing
        Me.txtService.Top = 0!
        Me.txtService.Width = 2.90625!
        '
        'txtPercentage
        '
        Me.txtPercentage.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.RightColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.TopColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.DataField = "InvoiceLinePercent"
        Me.txtPercentage.Height = 0.2!
        Me.txtPercentage.Left = 2.90625!
        Me.txtPercentage.Name = "txtPercentage"
        Me.txtPercentage.OutputFormat = resources.GetString("txtPercentage.OutputFormat")
        Me.txtPercentage.Style = "text-align: right; font-size: 7pt; "
        Me.txtPercentage.Text = Nothing
        Me.txtPercentage.Top = 0!
        Me.txtPercentage.Width = 0.5729167!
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
        Me.txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.DataField = "InvoiceLineAmount"
        Me.txtAmount.Height = 0.2!
        Me.txtAmount.Left = 3.479167!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right; font-size: 7pt; "
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0!
        Me.txtAmount.Width = 0.8125!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.DataField = "BudgetHrs"
        Me.txtEstHrs.Height = 0.2!
        Me.txtEstHrs.Left = 4.28125!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0!
        Me.txtEstHrs.Width = 0.78125!
        '
        'txtEstLabor
        '
        Me.txtEstLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstLabor.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstLabor.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstLabor.DataField = "BudgetAmt"
        Me.txtEstLabor.Height = 0.2!
        Me.txtEstLabor.Left = 5.864584!
        Me.txtEstLabor.Name = "txtEstLabor"
        Me.txtEstLabor.OutputFormat = resources.GetString("txtEstLabor.OutputFormat")
        Me.txtEstLabor.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstLabor.Text = Nothing
        Me.txtEstLabor.Top = 0!
        Me.txtEstLabor.Width = 1!
        '
        'txtActHrs
        '
        Me.txtActHrs.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHrs.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHrs.Border.RightColor = System.Drawing.Color.Black
        Me.txtActHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHrs.Border.TopColor = System.Drawing.Color.Black
        Me.txtActHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHrs.DataField = "ActHrs"
        Me.txtActHrs.Height = 0.2!
        Me.txtActHrs.Left = 5.0625!
        Me.txtActHrs.Name = "txtActHrs"
        Me.txtActHrs.OutputFormat = resources.GetString("txtActHrs.OutputFormat")
        Me.txtActHrs.Style = "text-align: right; font-size: 7pt; "
        Me.txtActHrs.Text = Nothing
        Me.txtActHrs.Top = 0!
        Me.txtActHrs.Width = 0.8020833!
        '
        'txtActLabor
        '
        Me.txtActLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActLabor.Border.RightColor = System.Drawing.Color.Black
        Me.txtActLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActLabor.Border.TopColor = System.Drawing.Color.Black
        Me.txtActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActLabor.DataField = "ActAmt"
        Me.txtActLabor.Height = 0.2!
        Me.txtActLabor.Left = 6.864584!
        Me.txtActLabor.Name = "txtActLabor"
        Me.txtActLabor.OutputFormat = resources.GetString("txtActLabor.OutputFormat")
        Me.txtActLabor.Style = "text-align: right; font-size: 7pt; "
        Me.txtActLabor.Text = Nothing
        Me.txtActLabor.Top = 0!
        Me.txtActLabor.Width = 0.9479167!
        '
        'txtBilled
        '
        Me.txtBilled.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.RightColor = System.Drawing.Color.Black
        Me.txtBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.TopColor = System.Drawing.Color.Black
        Me.txtBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.DataField = "AmountBilled"
        Me.txtBilled.Height = 0.2!
        Me.txtBilled.Left = 7.8125!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "text-align: right; font-size: 7pt; "
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0!
        Me.txtBilled.Width = 0.9270833!
        '
        'txtRemaining
        '
        Me.txtRemaining.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.RightColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.TopColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.DataField = "RemainingInv"
        Me.txtRemaining.Height = 0.2!
        Me.txtRemaining.Left = 8.739583!
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.OutputFormat = resources.GetString("txtRemaining.OutputFormat")
        Me.txtRemaining.Style = "text-align: right; font-size: 7pt; "
        Me.txtRemaining.Text = Nothing
        Me.txtRemaining.Top = 0!
        Me.txtRemaining.Width = 0.9270833!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblService, Me.lblPercentage, Me.lblAmount, Me.lblEstHrs, Me.lblEstLabor, Me.lblActHrs, Me.lblActLabor, Me.lblBilled, Me.lblRemaining})
        Me.ReportHeader.Height = 0.1875!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblService
        '
        Me.lblService.Border.BottomColor = System.Drawing.Color.Black
        Me.lblService.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.LeftColor = System.Drawing.Color.Black
        Me.lblService.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.RightColor = System.Drawing.Color.Black
        Me.lblService.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.TopColor = System.Drawing.Color.Black
        Me.lblService.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Height = 0.165!
        Me.lblService.HyperLink = Nothing
        Me.lblService.Left = 0!
        Me.lblService.Name = "lblService"
        Me.lblService.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblService.Text = "Service"
        Me.lblService.Top = 0!
        Me.lblService.Width = 2.90625!
        '
        'lblPercentage
        '
        Me.lblPercentage.Border.BottomColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.LeftColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.RightColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.TopColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Height = 0.165!
        Me.lblPercentage.HyperLink = Nothing
        Me.lblPercentage.Left = 2.90625!
        Me.lblPercentage.Name = "lblPercentage"
        Me.lblPercentage.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblPercentage.Text = "% of Est"
        Me.lblPercentage.Top = 0!
        Me.lblPercentage.Width = 0.5729167!
        '
        'lblAmount
        '
        Me.lblAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Height = 0.165!
        Me.lblAmount.HyperLink = Nothing
        Me.lblAmount.Left = 3.479167!
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblAmount.Text = "Bill Amt"
        Me.lblAmount.Top = 0!
        Me.lblAmount.Width = 0.8125!
        '
        'lblEstHrs
        '
        Me.lblEstHrs.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEstHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHrs.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEstHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHrs.Border.RightColor = System.Drawing.Color.Black
        Me.lblEstHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHrs.Border.TopColor = System.Drawing.Color.Black
        Me.lblEstHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHrs.Height = 0.165!
        Me.lblEstHrs.HyperLink = Nothing
        Me.lblEstHrs.Left = 4.28125!
        Me.lblEstHrs.Name = "lblEstHrs"
        Me.lblEstHrs.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblEstHrs.Text = "Est Hrs"
        Me.lblEstHrs.Top = 0!
        Me.lblEstHrs.Width = 0.78125!
        '
        'lblEstLabor
        '
        Me.lblEstLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEstLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEstLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.RightColor = System.Drawing.Color.Black
        Me.lblEstLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.TopColor = System.Drawing.Color.Black
        Me.lblEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Height = 0.165!
        Me.lblEstLabor.HyperLink = Nothing
        Me.lblEstLabor.Left = 5.864584!
        Me.lblEstLabor.Name = "lblEstLabor"
        Me.lblEstLabor.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblEstLabor.Text = "Est Labor"
        Me.lblEstLabor.Top = 0!
        Me.lblEstLabor.Width = 1!
        '
        'lblActHrs
        '
        Me.lblActHrs.Border.BottomColor = System.Drawing.Color.Black
        Me.lblActHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHrs.Border.LeftColor = System.Drawing.Color.Black
        Me.lblActHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHrs.Border.RightColor = System.Drawing.Color.Black
        Me.lblActHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHrs.Border.TopColor = System.Drawing.Color.Black
        Me.lblActHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHrs.Height = 0.165!
        Me.lblActHrs.HyperLink = Nothing
        Me.lblActHrs.Left = 5.0625!
        Me.lblActHrs.Name = "lblActHrs"
        Me.lblActHrs.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblActHrs.Text = "Act Hrs"
        Me.lblActHrs.Top = 0!
        Me.lblActHrs.Width = 0.8020833!
        '
        'lblActLabor
        '
        Me.lblActLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.lblActLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.lblActLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.RightColor = System.Drawing.Color.Black
        Me.lblActLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.TopColor = System.Drawing.Color.Black
        Me.lblActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Height = 0.165!
        Me.lblActLabor.HyperLink = Nothing
        Me.lblActLabor.Left = 6.864584!
        Me.lblActLabor.Name = "lblActLabor"
        Me.lblActLabor.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblActLabor.Text = "Act Labor"
        Me.lblActLabor.Top = 0!
        Me.lblActLabor.Width = 0.9479167!
        '
        'lblBilled
        '
        Me.lblBilled.Border.BottomColor = System.Drawing.Color.Black
        Me.lblBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.LeftColor = System.Drawing.Color.Black
        Me.lblBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.RightColor = System.Drawing.Color.Black
        Me.lblBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.TopColor = System.Drawing.Color.Black
        Me.lblBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Height = 0.165!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 7.8125!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0!
        Me.lblBilled.Width = 0.9270833!
        '
        'lblRemaining
        '
        Me.lblRemaining.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.RightColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.TopColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Height = 0.165!
        Me.lblRemaining.HyperLink = Nothing
        Me.lblRemaining.Left = 8.739583!
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7p" &
    "t; "
        Me.lblRemaining.Text = "Remaining"
        Me.lblRemaining.Top = 0!
        Me.lblRemaining.Width = 0.9270833!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'rptBillingWorksheetFFService
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
#End Region
End Class
End Namespace
