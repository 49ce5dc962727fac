Imports GrapeCity.ActiveReports

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptCalendarProto
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	<Global.System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptCalendarProto))
		Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.BgDay1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.Day1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.BgDay0 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.Day0 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.BgDay6 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.BgDay5 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.BgDay4 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.BgDay3 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.BgDay2 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
		Me.Day6 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.Day5 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.Day4 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.Day3 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.Day2 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.Gutter = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.srCalendars = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.srColorTypes = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PageHeader1
		'
		Me.PageHeader1.CanGrow = False
		Me.PageHeader1.Height = 0.0!
		Me.PageHeader1.Name = "PageHeader1"
		'
		'Detail1
		'
		Me.Detail1.ColumnSpacing = 0!
		Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.BgDay1, Me.Day1, Me.BgDay0, Me.Day0, Me.BgDay6, Me.BgDay5, Me.BgDay4, Me.BgDay3, Me.BgDay2, Me.Day6, Me.Day5, Me.Day4, Me.Day3, Me.Day2, Me.Gutter})
		Me.Detail1.Height = 0.5106667!
		Me.Detail1.Name = "Detail1"
		'
		'BgDay1
		'
		Me.BgDay1.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay1.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay1.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay1.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay1.Height = 0.5!
		Me.BgDay1.Left = 1.437!
		Me.BgDay1.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay1.LineWeight = 0.5!
		Me.BgDay1.Name = "BgDay1"
		Me.BgDay1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay1.Top = 0!
		Me.BgDay1.Width = 1.43!
		'
		'Day1
		'
		Me.Day1.CanShrink = False
		Me.Day1.CloseBorder = False
		Me.Day1.Height = 0.5!
		Me.Day1.Left = 1.491667!
		Me.Day1.Name = "Day1"
		Me.Day1.Report = Nothing
		Me.Day1.ReportName = "Day1"
		Me.Day1.Top = 0!
		Me.Day1.Width = 1.43!
		'
		'BgDay0
		'
		Me.BgDay0.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay0.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay0.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay0.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay0.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay0.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay0.Height = 0.5!
		Me.BgDay0.Left = 0.007!
		Me.BgDay0.LineColor = System.Drawing.Color.DarkGray
		Me.BgDay0.LineWeight = 0.5!
		Me.BgDay0.Name = "BgDay0"
		Me.BgDay0.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay0.Top = 0!
		Me.BgDay0.Width = 1.43!
		'
		'Day0
		'
		Me.Day0.CanShrink = False
		Me.Day0.CloseBorder = False
		Me.Day0.Height = 0.5!
		Me.Day0.Left = 0!
		Me.Day0.Name = "Day0"
		Me.Day0.Report = Nothing
		Me.Day0.ReportName = "Day0"
		Me.Day0.Top = 0!
		Me.Day0.Width = 1.43!
		'
		'BgDay6
		'
		Me.BgDay6.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay6.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay6.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay6.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay6.Height = 0.5!
		Me.BgDay6.Left = 8.587001!
		Me.BgDay6.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay6.LineWeight = 0.5!
		Me.BgDay6.Name = "BgDay6"
		Me.BgDay6.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay6.Top = 0!
		Me.BgDay6.Width = 1.43!
		'
		'BgDay5
		'
		Me.BgDay5.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay5.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay5.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay5.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay5.Height = 0.5!
		Me.BgDay5.Left = 7.157001!
		Me.BgDay5.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay5.LineWeight = 0.5!
		Me.BgDay5.Name = "BgDay5"
		Me.BgDay5.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay5.Top = 0!
		Me.BgDay5.Width = 1.43!
		'
		'BgDay4
		'
		Me.BgDay4.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay4.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay4.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay4.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay4.Height = 0.5!
		Me.BgDay4.Left = 5.727!
		Me.BgDay4.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay4.LineWeight = 0.5!
		Me.BgDay4.Name = "BgDay4"
		Me.BgDay4.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay4.Top = 0!
		Me.BgDay4.Width = 1.43!
		'
		'BgDay3
		'
		Me.BgDay3.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay3.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay3.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay3.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay3.Height = 0.5!
		Me.BgDay3.Left = 4.297!
		Me.BgDay3.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay3.LineWeight = 0.5!
		Me.BgDay3.Name = "BgDay3"
		Me.BgDay3.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay3.Top = 0!
		Me.BgDay3.Width = 1.43!
		'
		'BgDay2
		'
		Me.BgDay2.Border.BottomColor = System.Drawing.Color.DarkGray
		Me.BgDay2.Border.LeftColor = System.Drawing.Color.DarkGray
		Me.BgDay2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay2.Border.RightColor = System.Drawing.Color.DarkGray
		Me.BgDay2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.BgDay2.Border.TopColor = System.Drawing.Color.DarkGray
		Me.BgDay2.Height = 0.5!
		Me.BgDay2.Left = 2.867!
		Me.BgDay2.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
		Me.BgDay2.LineWeight = 0.5!
		Me.BgDay2.Name = "BgDay2"
		Me.BgDay2.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
		Me.BgDay2.Top = 0!
		Me.BgDay2.Width = 1.43!
		'
		'Day6
		'
		Me.Day6.CanShrink = False
		Me.Day6.CloseBorder = False
		Me.Day6.Height = 0.5!
		Me.Day6.Left = 8.950001!
		Me.Day6.Name = "Day6"
		Me.Day6.Report = Nothing
		Me.Day6.ReportName = "Day6"
		Me.Day6.Top = 0!
		Me.Day6.Width = 1.43!
		'
		'Day5
		'
		Me.Day5.CanShrink = False
		Me.Day5.CloseBorder = False
		Me.Day5.Height = 0.5!
		Me.Day5.Left = 7.458334!
		Me.Day5.Name = "Day5"
		Me.Day5.Report = Nothing
		Me.Day5.ReportName = "Day5"
		Me.Day5.Top = 0!
		Me.Day5.Width = 1.43!
		'
		'Day4
		'
		Me.Day4.CanShrink = False
		Me.Day4.CloseBorder = False
		Me.Day4.Height = 0.5!
		Me.Day4.Left = 5.966667!
		Me.Day4.Name = "Day4"
		Me.Day4.Report = Nothing
		Me.Day4.ReportName = "Day4"
		Me.Day4.Top = 0!
		Me.Day4.Width = 1.43!
		'
		'Day3
		'
		Me.Day3.CanShrink = False
		Me.Day3.CloseBorder = False
		Me.Day3.Height = 0.5!
		Me.Day3.Left = 4.475!
		Me.Day3.Name = "Day3"
		Me.Day3.Report = Nothing
		Me.Day3.ReportName = "Day3"
		Me.Day3.Top = 0!
		Me.Day3.Width = 1.43!
		'
		'Day2
		'
		Me.Day2.CanShrink = False
		Me.Day2.CloseBorder = False
		Me.Day2.Height = 0.5!
		Me.Day2.Left = 2.983334!
		Me.Day2.Name = "Day2"
		Me.Day2.Report = Nothing
		Me.Day2.ReportName = "Day2"
		Me.Day2.Top = 0!
		Me.Day2.Width = 1.43!
		'
		'Gutter
		'
		Me.Gutter.CloseBorder = False
		Me.Gutter.Height = 0.5!
		Me.Gutter.Left = 0!
		Me.Gutter.Name = "Gutter"
		Me.Gutter.Report = Nothing
		Me.Gutter.ReportName = "Gutter"
		Me.Gutter.Top = -7.450581E-09!
		Me.Gutter.Visible = False
		Me.Gutter.Width = 0.5209999!
		'
		'PageFooter1
		'
		Me.PageFooter1.CanGrow = False
		Me.PageFooter1.Height = 0.25!
		Me.PageFooter1.Name = "PageFooter1"
		'
		'ReportHeader1
		'
		Me.ReportHeader1.CanGrow = False
		Me.ReportHeader1.Height = 0.0!
		Me.ReportHeader1.Name = "ReportHeader1"
		Me.ReportHeader1.Visible = False
		'
		'ReportFooter1
		'
		Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srCalendars, Me.srColorTypes})
		Me.ReportFooter1.Height = 0.5625!
		Me.ReportFooter1.Name = "ReportFooter1"
		Me.ReportFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
		Me.ReportFooter1.Visible = False
		'
		'srCalendars
		'
		Me.srCalendars.CloseBorder = False
		Me.srCalendars.Height = 0.375!
		Me.srCalendars.Left = 0.125!
		Me.srCalendars.Name = "srCalendars"
		Me.srCalendars.Report = Nothing
		Me.srCalendars.ReportName = "SubReport1"
		Me.srCalendars.Top = 0.0625!
		Me.srCalendars.Width = 4.3125!
		'
		'srColorTypes
		'
		Me.srColorTypes.CloseBorder = False
		Me.srColorTypes.Height = 0.375!
		Me.srColorTypes.Left = 4.6875!
		Me.srColorTypes.Name = "srColorTypes"
		Me.srColorTypes.Report = Nothing
		Me.srColorTypes.ReportName = "SubReport1"
		Me.srColorTypes.Top = 0.0625!
		Me.srColorTypes.Width = 4.3125!
		'
		'rptCalendarProto
		'
		Me.MasterReport = False
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 10.0!
		Me.Sections.Add(Me.ReportHeader1)
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.PageFooter1)
		Me.Sections.Add(Me.ReportFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; " & _
            "font-size: 10pt; color: Black", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
	End Sub
	Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Friend WithEvents srCalendars As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents srColorTypes As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day0 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day2 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day3 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day4 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day5 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Day6 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents BgDay0 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay1 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay2 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay3 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay4 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay5 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents BgDay6 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents Gutter As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
End Class
