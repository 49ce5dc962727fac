Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptFinancialBalanceSheet
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptFinancialBalanceSheet))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtAccountHeader = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount1Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount2Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount3Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtColGroup1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtColGroup2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtColGroup3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtAccountHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1Header, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount2Header, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount3Header, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountHeader, Me.txtAmount1Header, Me.txtAmount2Header, Me.txtAmount3Header, Me.txtColGroup1, Me.txtColGroup2, Me.txtColGroup3})
        Me.PageHeader1.Height = 0.3354166!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'txtAccountHeader
        '
        Me.txtAccountHeader.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Height = 0.156!
        Me.txtAccountHeader.Left = 0!
        Me.txtAccountHeader.Name = "txtAccountHeader"
        Me.txtAccountHeader.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align:" &
    " middle; ddo-char-set: 1"
        Me.txtAccountHeader.Tag = "heading"
        Me.txtAccountHeader.Text = "Account"
        Me.txtAccountHeader.Top = 0.18!
        Me.txtAccountHeader.Width = 5.427!
        '
        'txtAmount1Header
        '
        Me.txtAmount1Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Height = 0.156!
        Me.txtAmount1Header.Left = 5.427!
        Me.txtAmount1Header.Name = "txtAmount1Header"
        Me.txtAmount1Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtAmount1Header.Tag = "heading"
        Me.txtAmount1Header.Text = "Amount"
        Me.txtAmount1Header.Top = 0.18!
        Me.txtAmount1Header.Width = 1.302!
        '
        'txtAmount2Header
        '
        Me.txtAmount2Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Height = 0.156!
        Me.txtAmount2Header.Left = 6.792!
        Me.txtAmount2Header.Name = "txtAmount2Header"
        Me.txtAmount2Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtAmount2Header.Tag = "heading"
        Me.txtAmount2Header.Text = "Compare Amount"
        Me.txtAmount2Header.Top = 0.18!
        Me.txtAmount2Header.Width = 1.302!
        '
        'txtAmount3Header
        '
        Me.txtAmount3Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Height = 0.156!
        Me.txtAmount3Header.Left = 8.157001!
        Me.txtAmount3Header.Name = "txtAmount3Header"
        Me.txtAmount3Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtAmount3Header.Tag = "heading"
        Me.txtAmount3Header.Text = "Difference"
        Me.txtAmount3Header.Top = 0.18!
        Me.txtAmount3Header.Width = 1.302!
        '
        'txtColGroup1
        '
        Me.txtColGroup1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Height = 0.18!
        Me.txtColGroup1.Left = 5.427!
        Me.txtColGroup1.Name = "txtColGroup1"
        Me.txtColGroup1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtColGroup1.Tag = "heading"
        Me.txtColGroup1.Text = Nothing
        Me.txtColGroup1.Top = 0.0!
        Me.txtColGroup1.Width = 1.302!
        '
        'txtColGroup2
        '
        Me.txtColGroup2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Height = 0.18!
        Me.txtColGroup2.Left = 6.792!
        Me.txtColGroup2.Name = "txtColGroup2"
        Me.txtColGroup2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtColGroup2.Tag = "heading"
        Me.txtColGroup2.Text = Nothing
        Me.txtColGroup2.Top = 0.0!
        Me.txtColGroup2.Width = 1.302!
        '
        'txtColGroup3
        '
        Me.txtColGroup3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Height = 0.18!
        Me.txtColGroup3.Left = 8.157001!
        Me.txtColGroup3.Name = "txtColGroup3"
        Me.txtColGroup3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtColGroup3.Tag = "heading"
        Me.txtColGroup3.Text = Nothing
        Me.txtColGroup3.Top = 0.0!
        Me.txtColGroup3.Width = 1.302!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName, Me.txtAmount1, Me.txtAmount2, Me.txtAmount3})
        Me.Detail1.Height = 0.1661667!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtAccountName
        '
        Me.txtAccountName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountName.DataField = "Label"
        Me.txtAccountName.Height = 0.156!
        Me.txtAccountName.Left = 0!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: inherit; " &
    "ddo-char-set: 1"
        Me.txtAccountName.Tag = "detail"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.0!
        Me.txtAccountName.Width = 5.427!
        '
        'txtAmount1
        '
        Me.txtAmount1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1.DataField = "Amount"
        Me.txtAmount1.Height = 0.156!
        Me.txtAmount1.Left = 5.427!
        Me.txtAmount1.Name = "txtAmount1"
        Me.txtAmount1.OutputFormat = resources.GetString("txtAmount1.OutputFormat")
        Me.txtAmount1.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtAmount1.Tag = "detail"
        Me.txtAmount1.Text = Nothing
        Me.txtAmount1.Top = 0.0!
        Me.txtAmount1.Width = 1.365!
        '
        'txtAmount2
        '
        Me.txtAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2.DataField = "CompareAmount"
        Me.txtAmount2.Height = 0.156!
        Me.txtAmount2.Left = 6.792!
        Me.txtAmount2.Name = "txtAmount2"
        Me.txtAmount2.OutputFormat = resources.GetString("txtAmount2.OutputFormat")
        Me.txtAmount2.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtAmount2.Tag = "detail"
        Me.txtAmount2.Text = Nothing
        Me.txtAmount2.Top = 0.0!
        Me.txtAmount2.Width = 1.365!
        '
        'txtAmount3
        '
        Me.txtAmount3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3.DataField = "Difference"
        Me.txtAmount3.Height = 0.156!
        Me.txtAmount3.Left = 8.157001!
        Me.txtAmount3.Name = "txtAmount3"
        Me.txtAmount3.OutputFormat = resources.GetString("txtAmount3.OutputFormat")
        Me.txtAmount3.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtAmount3.Tag = "detail"
        Me.txtAmount3.Text = Nothing
        Me.txtAmount3.Top = 0.0!
        Me.txtAmount3.Width = 1.365!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.156!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptFinancialBalanceSheet
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.910666!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; " &
            "font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtAccountHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1Header, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount2Header, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount3Header, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAccountHeader As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount1Header As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount2Header As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount3Header As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtColGroup1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtColGroup2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtColGroup3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

End Class
End Namespace
