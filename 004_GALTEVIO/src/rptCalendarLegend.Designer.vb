<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptCalendarLegend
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
        Dim resources As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(GetType(rptCalendarLegend))
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.box = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.txtLegendTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.TextBox1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtLegendTitle,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.box, Me.TextBox1})
        Me.Detail1.Height = 0.1458333!
        Me.Detail1.Name = "Detail1"
        '
        'box
        '
        Me.box.Border.BottomColor = System.Drawing.Color.Black
        Me.box.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.LeftColor = System.Drawing.Color.Black
        Me.box.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.RightColor = System.Drawing.Color.Black
        Me.box.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Border.TopColor = System.Drawing.Color.Black
        Me.box.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.box.Height = 0.13!
        Me.box.Left = 0.0625!
        Me.box.Name = "box"
        Me.box.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New Nullable(Of Single)(CType(9.999999!,Single)))
        Me.box.Top = 0!
        Me.box.Width = 0.13!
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
        Me.TextBox1.DataField = "label"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 0.25!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 7pt; "
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 3.5625!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLegendTitle})
        Me.ReportHeader1.Height = 0.1875!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'txtLegendTitle
        '
        Me.txtLegendTitle.Border.BottomColor = System.Drawing.Color.Black
        Me.txtLegendTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLegendTitle.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLegendTitle.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLegendTitle.Border.RightColor = System.Drawing.Color.Black
        Me.txtLegendTitle.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLegendTitle.Border.TopColor = System.Drawing.Color.Black
        Me.txtLegendTitle.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLegendTitle.Height = 0.125!
        Me.txtLegendTitle.Left = 0!
        Me.txtLegendTitle.Name = "txtLegendTitle"
        Me.txtLegendTitle.Style = "font-weight: bold; font-size: 7pt; "
        Me.txtLegendTitle.Text = Nothing
        Me.txtLegendTitle.Top = 0!
        Me.txtLegendTitle.Width = 3.8125!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.01041667!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptCalendarLegend
        '
        Me.MasterReport = false
        Me.PageSettings.Margins.Bottom = 0.25!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.25!
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 3.927083!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: nor"& _ 
                    "mal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita"& _ 
                    "lic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.TextBox1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtLegendTitle,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

End Sub
    Friend WithEvents box As GrapeCity.ActiveReports.SectionReportModel.Shape
    Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents txtLegendTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
End Class
