<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptCalendarGutterProto
    Inherits GrapeCity.ActiveReports.SectionReport

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(GetType(rptCalendarGutterProto))
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.HourBg = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.HourLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.HourLine = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.HourLabel,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail1
        '
        Me.Detail1.CanGrow = false
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.HourBg, Me.HourLabel, Me.HourLine})
        Me.Detail1.Height = 0.2!
        Me.Detail1.Name = "Detail1"
        '
        'HourBg
        '
        Me.HourBg.Height = 0.2!
        Me.HourBg.Left = 0!
        Me.HourBg.LineColor = System.Drawing.Color.DarkGray
        Me.HourBg.LineWeight = 0.5!
        Me.HourBg.Name = "HourBg"
        Me.HourBg.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New Nullable(Of Single)(CType(25!,Single)))
        Me.HourBg.Style = GrapeCity.ActiveReports.SectionReportModel.ShapeType.RoundRect
        Me.HourBg.Top = 0!
        Me.HourBg.Width = 1.43!
        '
        'HourLabel
        '
        Me.HourLabel.CanGrow = false
        Me.HourLabel.DataField = "label"
        Me.HourLabel.Height = 0.2!
        Me.HourLabel.Left = 0!
        Me.HourLabel.Name = "HourLabel"
        Me.HourLabel.Style = "color: Black; font-size: 7pt"
        Me.HourLabel.Text = "TextBox1"
        Me.HourLabel.Top = 0!
        Me.HourLabel.Width = 1.43!
        '
        'HourLine
        '
        Me.HourLine.Height = 0!
        Me.HourLine.Left = 0!
        Me.HourLine.LineColor = System.Drawing.Color.FromArgb(CType(CType(169,Byte),Integer), CType(CType(169,Byte),Integer), CType(CType(169,Byte),Integer))
        Me.HourLine.LineWeight = 1!
        Me.HourLine.Name = "HourLine"
        Me.HourLine.Top = 0!
        Me.HourLine.Width = 1.43!
        Me.HourLine.X1 = 0!
        Me.HourLine.X2 = 1.43!
        Me.HourLine.Y1 = 0!
        Me.HourLine.Y2 = 0!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.CanGrow = false
        Me.ReportHeader1.Height = 0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.CanGrow = false
        Me.ReportFooter1.Height = 0!
        Me.ReportFooter1.Name = "ReportFooter1"
        Me.ReportFooter1.Visible = false
        '
        'rptCalendarGutterProto
        '
        Me.MasterReport = false
        Me.PageSettings.Margins.Bottom = 0.25!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.25!
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal"& _ 
                    "; font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita"& _ 
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.HourLabel,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

End Sub
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents HourLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents HourBg As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents HourLine As GrapeCity.ActiveReports.SectionReportModel.Line
End Class
