<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptCalendar
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	'UserControl overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
		End If
		MyBase.Dispose(disposing)
	End Sub

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptCalendar))
		Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.srCalendars = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.srColorTypes = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		' 
		' PageHeader1
		' 
		Me.PageHeader1.Height = 0!
		Me.PageHeader1.Name = "PageHeader1"
		' 
		' Detail1
		' 
		Me.Detail1.ColumnSpacing = 0F
		Me.Detail1.Height = 0!
		Me.Detail1.Name = "Detail1"
		' 
		' PageFooter1
		' 
		Me.PageFooter1.Height = 0!
		Me.PageFooter1.Name = "PageFooter1"
		' 
		' ReportHeader1
		' 
		Me.ReportHeader1.Height = 0.01041667F
		Me.ReportHeader1.Name = "ReportHeader1"
		' 
		' ReportFooter1
		' 
		Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl(){Me.srCalendars, Me.srColorTypes})
		Me.ReportFooter1.Height = 0.5625F
		Me.ReportFooter1.Name = "ReportFooter1"
		Me.ReportFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
		Me.ReportFooter1.Visible = False
		' 
		' srCalendars
		' 
		Me.srCalendars.Border.BottomColor = System.Drawing.Color.Black
		Me.srCalendars.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srCalendars.Border.LeftColor = System.Drawing.Color.Black
		Me.srCalendars.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srCalendars.Border.RightColor = System.Drawing.Color.Black
		Me.srCalendars.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srCalendars.Border.TopColor = System.Drawing.Color.Black
		Me.srCalendars.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srCalendars.CloseBorder = False
		Me.srCalendars.Height = 0.375F
		Me.srCalendars.Left = 0.125F
		Me.srCalendars.Name = "srCalendars"
		Me.srCalendars.Report = Nothing
		Me.srCalendars.ReportName = "SubReport1"
		Me.srCalendars.Top = 0.0625F
		Me.srCalendars.Width = 4.3125F
		' 
		' srColorTypes
		' 
		Me.srColorTypes.Border.BottomColor = System.Drawing.Color.Black
		Me.srColorTypes.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srColorTypes.Border.LeftColor = System.Drawing.Color.Black
		Me.srColorTypes.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srColorTypes.Border.RightColor = System.Drawing.Color.Black
		Me.srColorTypes.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srColorTypes.Border.TopColor = System.Drawing.Color.Black
		Me.srColorTypes.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.srColorTypes.CloseBorder = False
		Me.srColorTypes.Height = 0.375F
		Me.srColorTypes.Left = 4.6875F
		Me.srColorTypes.Name = "srColorTypes"
		Me.srColorTypes.Report = Nothing
		Me.srColorTypes.ReportName = "SubReport1"
		Me.srColorTypes.Top = 0.0625F
		Me.srColorTypes.Width = 4.3125F
		' 
		' rptCalendar
		' 
		Me.MasterReport = False
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
		Me.PageSettings.PaperHeight = 11.0F
		Me.PageSettings.PaperWidth = 8.5F
		Me.PrintWidth = 10F
		Me.Sections.Add(Me.ReportHeader1)
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.PageFooter1)
		Me.Sections.Add(Me.ReportFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f" & "ont-size: 10pt; color: Black; ", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
	Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Friend WithEvents srCalendars As GrapeCity.ActiveReports.SectionReportModel.SubReport
	Friend WithEvents srColorTypes As GrapeCity.ActiveReports.SectionReportModel.SubReport

End Class
