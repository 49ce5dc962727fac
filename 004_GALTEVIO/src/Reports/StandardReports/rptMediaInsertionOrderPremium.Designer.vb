Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptMediaInsertionOrderPremium.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptMediaInsertionOrderPremium
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
		End If
		MyBase.Dispose(disposing)
	End Sub

	#Region "ActiveReports Designer generated code"
	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	private sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaInsertionOrderPremium))
		Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
		Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail
		Me.txtPremiumID = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
		Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
		Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
		Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
		Me.txtGrossAmountGroup = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtNetAmountGroup = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		CType(Me.txtPremiumID,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtGrossAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtNetAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtGrossAmountGroup,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtNetAmountGroup,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
		'
		'PageHeader1
		'
		Me.PageHeader1.CanShrink = true
		Me.PageHeader1.Height = 0!
		Me.PageHeader1.Name = "PageHeader1"
		'
		'Detail1
		'
		Me.Detail1.CanShrink = true
		Me.Detail1.ColumnSpacing = 0!
		Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPremiumID, Me.txtGrossAmount, Me.txtNetAmount})
		Me.Detail1.Height = 0.2!
		Me.Detail1.KeepTogether = true
		Me.Detail1.Name = "Detail1"
		'
		'txtPremiumID
		'
		Me.txtPremiumID.CanShrink = true
		Me.txtPremiumID.DataField = "PremiumID"
		Me.txtPremiumID.Height = 0.2!
		Me.txtPremiumID.Left = 0!
		Me.txtPremiumID.Name = "txtPremiumID"
		Me.txtPremiumID.Text = Nothing
		Me.txtPremiumID.Top = 0!
		Me.txtPremiumID.Width = 4.219!
		'
		'txtGrossAmount
		'
		Me.txtGrossAmount.CanShrink = true
		Me.txtGrossAmount.DataField = "GrossAmount"
		Me.txtGrossAmount.Height = 0.2!
		Me.txtGrossAmount.Left = 4.219!
		Me.txtGrossAmount.Name = "txtGrossAmount"
		Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
		Me.txtGrossAmount.Style = "text-align: right"
		Me.txtGrossAmount.Tag = ""
		Me.txtGrossAmount.Text = Nothing
		Me.txtGrossAmount.Top = 0!
		Me.txtGrossAmount.Width = 1!
		'
		'txtNetAmount
		'
		Me.txtNetAmount.CanShrink = true
		Me.txtNetAmount.DataField = "TotalCost"
		Me.txtNetAmount.Height = 0.2!
		Me.txtNetAmount.Left = 5.219!
		Me.txtNetAmount.Name = "txtNetAmount"
		Me.txtNetAmount.OutputFormat = resources.GetString("txtNetAmount.OutputFormat")
		Me.txtNetAmount.Style = "text-align: right"
		Me.txtNetAmount.Text = Nothing
		Me.txtNetAmount.Top = 0!
		Me.txtNetAmount.Width = 0.8200001!
		'
		'PageFooter1
		'
		Me.PageFooter1.CanShrink = true
		Me.PageFooter1.Height = 0!
		Me.PageFooter1.Name = "PageFooter1"
		'
		'ReportHeader1
		'
		Me.ReportHeader1.CanShrink = true
		Me.ReportHeader1.Height = 0!
		Me.ReportHeader1.Name = "ReportHeader1"
		'
		'ReportFooter1
		'
		Me.ReportFooter1.CanShrink = true
		Me.ReportFooter1.Height = 0!
		Me.ReportFooter1.Name = "ReportFooter1"
		'
		'GroupHeader1
		'
		Me.GroupHeader1.CanShrink = true
		Me.GroupHeader1.DataField = "PurchaseOrderKey"
		Me.GroupHeader1.Height = 0!
		Me.GroupHeader1.Name = "GroupHeader1"
		'
		'GroupFooter1
		'
		Me.GroupFooter1.CanShrink = true
		Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrossAmountGroup, Me.txtNetAmountGroup})
		Me.GroupFooter1.Height = 0.2083333!
		Me.GroupFooter1.Name = "GroupFooter1"
		'
		'txtGrossAmountGroup
		'
		Me.txtGrossAmountGroup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtGrossAmountGroup.CanShrink = true
		Me.txtGrossAmountGroup.DataField = "GrossAmount"
		Me.txtGrossAmountGroup.Height = 0.2!
		Me.txtGrossAmountGroup.Left = 4.219!
		Me.txtGrossAmountGroup.Name = "txtGrossAmountGroup"
		Me.txtGrossAmountGroup.OutputFormat = resources.GetString("txtGrossAmountGroup.OutputFormat")
		Me.txtGrossAmountGroup.Style = "text-align: right"
		Me.txtGrossAmountGroup.SummaryGroup = "GroupHeader1"
		Me.txtGrossAmountGroup.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
		Me.txtGrossAmountGroup.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGrossAmountGroup.Tag = ""
		Me.txtGrossAmountGroup.Text = Nothing
		Me.txtGrossAmountGroup.Top = 0!
		Me.txtGrossAmountGroup.Width = 1!
		'
		'txtNetAmountGroup
		'
		Me.txtNetAmountGroup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtNetAmountGroup.CanShrink = true
		Me.txtNetAmountGroup.DataField = "TotalCost"
		Me.txtNetAmountGroup.Height = 0.2!
		Me.txtNetAmountGroup.Left = 5.219!
		Me.txtNetAmountGroup.Name = "txtNetAmountGroup"
		Me.txtNetAmountGroup.OutputFormat = resources.GetString("txtNetAmountGroup.OutputFormat")
		Me.txtNetAmountGroup.Style = "text-align: right"
		Me.txtNetAmountGroup.SummaryGroup = "GroupHeader1"
		Me.txtNetAmountGroup.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
		Me.txtNetAmountGroup.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtNetAmountGroup.Text = Nothing
		Me.txtNetAmountGroup.Top = 0!
		Me.txtNetAmountGroup.Width = 0.8200001!
		'
		'rptMediaInsertionOrderPremium
		'
		Me.MasterReport = false
		Me.PageSettings.PaperHeight = 11!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 6.06!
		Me.Sections.Add(Me.ReportHeader1)
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.GroupHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.GroupFooter1)
		Me.Sections.Add(Me.PageFooter1)
		Me.Sections.Add(Me.ReportFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal"& _ 
						"; font-size: 10pt; color: Black", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: itali"& _ 
						"c", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.txtPremiumID,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrossAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtNetAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrossAmountGroup,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtNetAmountGroup,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me,System.ComponentModel.ISupportInitialize).EndInit
	End sub
	Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
	Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Private WithEvents txtPremiumID As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents txtGrossAmountGroup As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtNetAmountGroup As GrapeCity.ActiveReports.SectionReportModel.TextBox
	#End Region
End Class
End Namespace
