Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptCalendarDayProto
    Inherits GrapeCity.ActiveReports.SectionReport

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptCalendarDayProto))
        Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        EventBg = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        EventLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Marker = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        HeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        AllDayLine = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(EventLabel, ISupportInitialize).BeginInit()
        CType(HeaderLabel, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        '
        'Detail1
        '
        Detail1.ColumnSpacing = 0.0!
        Detail1.CanGrow = False
        Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {EventBg, EventLabel, Marker})
        Detail1.Height = 0.2!
        Detail1.Name = "Detail1"
        '
        'EventBg
        '
        EventBg.Height = 0.2!
        EventBg.Left = 0.0!
        EventBg.LineColor = System.Drawing.Color.DarkGray
        EventBg.LineWeight = 0.5!
        EventBg.Name = "EventBg"
        EventBg.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(25.0!)
        EventBg.Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.RoundRect
        EventBg.Top = 0.0!
        EventBg.Width = 1.43!
        '
        'EventLabel
        '
        EventLabel.CanGrow = False
        EventLabel.DataField = "title"
        EventLabel.Height = 0.2!
        EventLabel.Left = 0.0!
        EventLabel.Name = "EventLabel"
        EventLabel.Style = "color: Black; font-size: 7pt"
        EventLabel.Text = "TextBox1"
        EventLabel.Top = 0.0!
        EventLabel.Width = 1.43!
        '
        'Marker
        '
        Marker.Height = 0.14!
        Marker.Left = 1.3!
        Marker.Name = "Marker"
        Marker.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
        Marker.Top = 0.03!
        Marker.Width = 0.1!
        '
        'ReportHeader1
        '
        ReportHeader1.CanGrow = False
        ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {HeaderLabel})
        ReportHeader1.Height = 0.2!
        ReportHeader1.Name = "ReportHeader1"
        '
        'HeaderLabel
        '
        HeaderLabel.Border.BottomColor = System.Drawing.Color.DarkGray
        HeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        HeaderLabel.Border.LeftColor = System.Drawing.Color.DarkGray
        HeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        HeaderLabel.Border.RightColor = System.Drawing.Color.DarkGray
        HeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        HeaderLabel.Border.TopColor = System.Drawing.Color.DarkGray
        HeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        HeaderLabel.CanGrow = False
        HeaderLabel.Height = 0.2!
        HeaderLabel.Left = 0.0!
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        HeaderLabel.Text = "TextBox1"
        HeaderLabel.Top = 0.0!
        HeaderLabel.Width = 1.43!
        '
        'ReportFooter1
        '
        ReportFooter1.CanGrow = False
        ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {AllDayLine})
        ReportFooter1.Height = 0.0!
        ReportFooter1.Name = "ReportFooter1"
        ReportFooter1.Visible = False
        '
        'AllDayLine
        '
        AllDayLine.Height = 0.0!
        AllDayLine.Left = 0.0!
        AllDayLine.LineColor = System.Drawing.Color.DarkGray
        AllDayLine.LineWeight = 1.0!
        AllDayLine.Name = "AllDayLine"
        AllDayLine.Top = 0.0!
        AllDayLine.Width = 1.43!
        AllDayLine.X1 = 0.0!
        AllDayLine.X2 = 1.43!
        AllDayLine.Y1 = 0.0!
        AllDayLine.Y2 = 0.0!
        '
        'rptCalendarDayProto
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.25!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.25!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-" &
            "size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "He" &
            "ading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(EventLabel, ISupportInitialize).EndInit()
        CType(HeaderLabel, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents HeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents EventLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Marker As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents EventBg As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents AllDayLine As GrapeCity.ActiveReports.SectionReportModel.Line
End Class
