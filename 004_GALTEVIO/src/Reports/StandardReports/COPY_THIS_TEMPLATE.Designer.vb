Namespace Reports.StandardReports
''' <summary>
''' Summary description for COPY_THIS_TEMPLATE.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class COPY_THIS_TEMPLATE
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
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(COPY_THIS_TEMPLATE))
		Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
		Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail
		Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
		Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
		Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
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
		Me.Detail1.ColumnSpacing = 0!
		Me.Detail1.Height = 0.01041667!
		Me.Detail1.KeepTogether = true
		Me.Detail1.Name = "Detail1"
		'
		'PageFooter1
		'
		Me.PageFooter1.Height = 0!
		Me.PageFooter1.Name = "PageFooter1"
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
		'COPY_THIS_TEMPLATE
		'
		Me.MasterReport = false
		Me.PageSettings.PaperHeight = 11!
		Me.PageSettings.PaperWidth = 8.5!
		Me.Sections.Add(Me.ReportHeader1)
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.PageFooter1)
		Me.Sections.Add(Me.ReportFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal"& _ 
						"; font-size: 10pt; color: Black; ", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: itali"& _ 
						"c; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
		CType(Me,System.ComponentModel.ISupportInitialize).EndInit
	End sub
	Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
	Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	#End Region
End Class
End Namespace
