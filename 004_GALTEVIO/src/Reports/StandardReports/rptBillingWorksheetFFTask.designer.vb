Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheetFFTask
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private lblTaskName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblPercentage As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstHrs As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstExp As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActHrs As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActExp As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblRemaining As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtTaskName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercentage As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstExp As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActExp As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetFFTask))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblTaskName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPercentage = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblAmount = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstHrs = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstExp = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActHrs = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActExp = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRemaining = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskName, Me.txtPercentage, Me.txtAmount, Me.txtEstHrs, Me.txtEstLabor, Me.txtEstExp, Me.txtEstTotal, Me.txtActHrs, Me.txtActLabor, Me.txtActExp, Me.txtActTotal, Me.txtBilled, Me.txtRemaining})
        Me.Detail.Height = 0.2076389!
        Me.Detail.Name = "Detail"
        '
        'txtTaskName
        '
        Me.txtTaskName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTaskName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTaskName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskName.Border.RightColor = System.Drawing.Color.Black
        Me.txtTaskName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskName.Border.TopColor = System.Drawing.Color.Black
        Me.txtTaskName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskName.DataField = "TaskFullName"
        Me.txtTaskName.Height = 0.2!
        Me.txtTaskName.Left = 0!
        Me.txtTaskName.Name = "txtTaskName"
        Me.txtTaskName.Style = "font-size: 7pt; "
        Me.txtTaskName.Text = Nothing
        Me.txtTaskName.Top = 0!
        Me.txtTaskName.Width = 2.270833!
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
        Me.txtPercentage.Left = 2.270833!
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
        Me.txtAmount.Left = 2.84375!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right; font-size: 7pt; "
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0!
        Me.txtAmount.Width = 0.6875!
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
        Me.txtEstHrs.Left = 3.53125!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0!
        Me.txtEstHrs.Width = 0.5625!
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
        Me.txtEstLabor.Left = 4.09375!
        Me.txtEstLabor.Name = "txtEstLabor"
        Me.txtEstLabor.OutputFormat = resources.GetString("txtEstLabor.OutputFormat")
        Me.txtEstLabor.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstLabor.Text = Nothing
        Me.txtEstLabor.Top = 0!
        Me.txtEstLabor.Width = 0.5833334!
        '
        'txtEstExp
        '
        Me.txtEstExp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.DataField = "BudgetExp"
        Me.txtEstExp.Height = 0.2!
        Me.txtEstExp.Left = 4.677083!
        Me.txtEstExp.Name = "txtEstExp"
        Me.txtEstExp.OutputFormat = resources.GetString("txtEstExp.OutputFormat")
        Me.txtEstExp.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstExp.Text = Nothing
        Me.txtEstExp.Top = 0!
        Me.txtEstExp.Width = 0.5625!
        '
        'txtEstTotal
        '
        Me.txtEstTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstTotal.Height = 0.2!
        Me.txtEstTotal.Left = 5.239583!
        Me.txtEstTotal.Name = "txtEstTotal"
        Me.txtEstTotal.OutputFormat = resources.GetString("txtEstTotal.OutputFormat")
        Me.txtEstTotal.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstTotal.Text = Nothing
        Me.txtEstTotal.Top = 0!
        Me.txtEstTotal.Width = 0.6979167!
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
        Me.txtActHrs.Left = 5.9375!
        Me.txtActHrs.Name = "txtActHrs"
        Me.txtActHrs.OutputFormat = resources.GetString("txtActHrs.OutputFormat")
        Me.txtActHrs.Style = "text-align: right; font-size: 7pt; "
        Me.txtActHrs.Text = Nothing
        Me.txtActHrs.Top = 0!
        Me.txtActHrs.Width = 0.625!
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
        Me.txtActLabor.Left = 6.5625!
        Me.txtActLabor.Name = "txtActLabor"
        Me.txtActLabor.OutputFormat = resources.GetString("txtActLabor.OutputFormat")
        Me.txtActLabor.Style = "text-align: right; font-size: 7pt; "
        Me.txtActLabor.Text = Nothing
        Me.txtActLabor.Top = 0!
        Me.txtActLabor.Width = 0.53125!
        '
        'txtActExp
        '
        Me.txtActExp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.RightColor = System.Drawing.Color.Black
        Me.txtActExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.TopColor = System.Drawing.Color.Black
        Me.txtActExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.DataField = "ActExp"
        Me.txtActExp.Height = 0.2!
        Me.txtActExp.Left = 7.09375!
        Me.txtActExp.Name = "txtActExp"
        Me.txtActExp.OutputFormat = resources.GetString("txtActExp.OutputFormat")
        Me.txtActExp.Style = "text-align: right; font-size: 7pt; "
        Me.txtActExp.Text = Nothing
        Me.txtActExp.Top = 0!
        Me.txtActExp.Width = 0.59375!
        '
        'txtActTotal
        '
        Me.txtActTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtActTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtActTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActTotal.Height = 0.2!
        Me.txtActTotal.Left = 7.6875!
        Me.txtActTotal.Name = "txtActTotal"
        Me.txtActTotal.OutputFormat = resources.GetString("txtActTotal.OutputFormat")
        Me.txtActTotal.Style = "text-align: right; font-size: 7pt; "
        Me.txtActTotal.Text = Nothing
        Me.txtActTotal.Top = 0!
        Me.txtActTotal.Width = 0.6666667!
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
        Me.txtBilled.Left = 8.354167!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "text-align: right; font-size: 7pt; "
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0!
        Me.txtBilled.Width = 0.7395833!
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
        Me.txtRemaining.Left = 9.09375!
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.OutputFormat = resources.GetString("txtRemaining.OutputFormat")
        Me.txtRemaining.Style = "text-align: right; font-size: 7pt; "
        Me.txtRemaining.Text = Nothing
        Me.txtRemaining.Top = 0!
        Me.txtRemaining.Width = 0.7916667!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTaskName, Me.lblPercentage, Me.lblAmount, Me.lblEstHrs, Me.lblEstLabor, Me.lblEstExp, Me.lblEstTotal, Me.lblActHrs, Me.lblActLabor, Me.lblActExp, Me.lblActTotal, Me.lblBilled, Me.lblRemaining})
        Me.ReportHeader.Height = 0.1763889!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblTaskName
        '
        Me.lblTaskName.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTaskName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTaskName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.RightColor = System.Drawing.Color.Black
        Me.lblTaskName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.TopColor = System.Drawing.Color.Black
        Me.lblTaskName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Height = 0.165!
        Me.lblTaskName.HyperLink = Nothing
        Me.lblTaskName.Left = 0!
        Me.lblTaskName.Name = "lblTaskName"
        Me.lblTaskName.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblTaskName.Text = "Task"
        Me.lblTaskName.Top = 0!
        Me.lblTaskName.Width = 2.270833!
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
        Me.lblPercentage.Left = 2.270833!
        Me.lblPercentage.Name = "lblPercentage"
        Me.lblPercentage.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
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
        Me.lblAmount.Left = 2.84375!
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblAmount.Text = "Bill Amt"
        Me.lblAmount.Top = 0!
        Me.lblAmount.Width = 0.6875!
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
        Me.lblEstHrs.Left = 3.53125!
        Me.lblEstHrs.Name = "lblEstHrs"
        Me.lblEstHrs.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblEstHrs.Text = "Est Hrs"
        Me.lblEstHrs.Top = 0!
        Me.lblEstHrs.Width = 0.5625!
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
        Me.lblEstLabor.Left = 4.09375!
        Me.lblEstLabor.Name = "lblEstLabor"
        Me.lblEstLabor.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblEstLabor.Text = "Est Labor"
        Me.lblEstLabor.Top = 0!
        Me.lblEstLabor.Width = 0.5833334!
        '
        'lblEstExp
        '
        Me.lblEstExp.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.RightColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.TopColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Height = 0.165!
        Me.lblEstExp.HyperLink = Nothing
        Me.lblEstExp.Left = 4.677083!
        Me.lblEstExp.Name = "lblEstExp"
        Me.lblEstExp.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblEstExp.Text = "Est Exp"
        Me.lblEstExp.Top = 0!
        Me.lblEstExp.Width = 0.5625!
        '
        'lblEstTotal
        '
        Me.lblEstTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEstTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEstTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstTotal.Border.RightColor = System.Drawing.Color.Black
        Me.lblEstTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstTotal.Border.TopColor = System.Drawing.Color.Black
        Me.lblEstTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstTotal.Height = 0.165!
        Me.lblEstTotal.HyperLink = Nothing
        Me.lblEstTotal.Left = 5.239583!
        Me.lblEstTotal.Name = "lblEstTotal"
        Me.lblEstTotal.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblEstTotal.Text = "Est Total"
        Me.lblEstTotal.Top = 0!
        Me.lblEstTotal.Width = 0.6979167!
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
        Me.lblActHrs.Left = 5.9375!
        Me.lblActHrs.Name = "lblActHrs"
        Me.lblActHrs.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblActHrs.Text = "Act Hrs"
        Me.lblActHrs.Top = 0!
        Me.lblActHrs.Width = 0.625!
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
        Me.lblActLabor.Left = 6.5625!
        Me.lblActLabor.Name = "lblActLabor"
        Me.lblActLabor.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblActLabor.Text = "Act Labor"
        Me.lblActLabor.Top = 0!
        Me.lblActLabor.Width = 0.53125!
        '
        'lblActExp
        '
        Me.lblActExp.Border.BottomColor = System.Drawing.Color.Black
        Me.lblActExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.LeftColor = System.Drawing.Color.Black
        Me.lblActExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.RightColor = System.Drawing.Color.Black
        Me.lblActExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.TopColor = System.Drawing.Color.Black
        Me.lblActExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Height = 0.165!
        Me.lblActExp.HyperLink = Nothing
        Me.lblActExp.Left = 7.09375!
        Me.lblActExp.Name = "lblActExp"
        Me.lblActExp.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblActExp.Text = "Act Exp"
        Me.lblActExp.Top = 0!
        Me.lblActExp.Width = 0.59375!
        '
        'lblActTotal
        '
        Me.lblActTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.lblActTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.lblActTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActTotal.Border.RightColor = System.Drawing.Color.Black
        Me.lblActTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActTotal.Border.TopColor = System.Drawing.Color.Black
        Me.lblActTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActTotal.Height = 0.165!
        Me.lblActTotal.HyperLink = Nothing
        Me.lblActTotal.Left = 7.6875!
        Me.lblActTotal.Name = "lblActTotal"
        Me.lblActTotal.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblActTotal.Text = "Act Total"
        Me.lblActTotal.Top = 0!
        Me.lblActTotal.Width = 0.6666667!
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
        Me.lblBilled.Left = 8.354167!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0!
        Me.lblBilled.Width = 0.7395833!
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
        Me.lblRemaining.Left = 9.09375!
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblRemaining.Text = "Remaining"
        Me.lblRemaining.Top = 0!
        Me.lblRemaining.Width = 0.7916667!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'rptBillingWorksheetFFTask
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
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTaskName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
