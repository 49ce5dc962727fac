Namespace Reports.StandardReports
Partial Public Class rptARSalesJournalSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Debit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Credit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptARSalesJournalSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Debit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Credit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Debit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Credit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox9, Me.TextBox10, Me.TextBox11})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "AccountName"
        Me.TextBox9.Height = 0.16875!
        Me.TextBox9.Left = 0.0!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "font-size: 7pt; ddo-char-set: 1"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.0!
        Me.TextBox9.Width = 4.37!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "Debit"
        Me.TextBox10.Height = 0.16875!
        Me.TextBox10.Left = 4.37!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.0!
        Me.TextBox10.Width = 1.08!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "Credit"
        Me.TextBox11.Height = 0.16875!
        Me.TextBox11.Left = 5.45!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0.0!
        Me.TextBox11.Width = 0.94!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox12})
        Me.ReportHeader.Height = 0.5524167!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 0.0!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox6.Text = "Account"
        Me.TextBox6.Top = 0.375!
        Me.TextBox6.Width = 4.37!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Height = 0.15625!
        Me.TextBox7.Left = 4.37!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox7.Text = "Debit"
        Me.TextBox7.Top = 0.375!
        Me.TextBox7.Width = 1.08!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Height = 0.15625!
        Me.TextBox8.Left = 5.45!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox8.Text = "Credit"
        Me.TextBox8.Top = 0.375!
        Me.TextBox8.Width = 0.94!
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.2395833!
        Me.TextBox12.Left = 0.0!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 10pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox12.Text = "Account Summary"
        Me.TextBox12.Top = 0.1458333!
        Me.TextBox12.Width = 6.39!
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Debit1, Me.Credit1})
        Me.ReportFooter.Height = 0.2708333!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Debit1
        '
        Me.Debit1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Debit1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Debit1.DataField = "Debit"
        Me.Debit1.Height = 0.16875!
        Me.Debit1.Left = 4.37!
        Me.Debit1.Name = "Debit1"
        Me.Debit1.OutputFormat = resources.GetString("Debit1.OutputFormat")
        Me.Debit1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Debit1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Debit1.Text = Nothing
        Me.Debit1.Top = 0.083!
        Me.Debit1.Width = 1.08!
        '
        'Credit1
        '
        Me.Credit1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Credit1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Credit1.DataField = "Credit"
        Me.Credit1.Height = 0.16875!
        Me.Credit1.Left = 5.45!
        Me.Credit1.Name = "Credit1"
        Me.Credit1.OutputFormat = resources.GetString("Credit1.OutputFormat")
        Me.Credit1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Credit1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Credit1.Text = Nothing
        Me.Credit1.Top = 0.083!
        Me.Credit1.Width = 0.94!
        '
        'rptARSalesJournalSummary
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" &
            "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Debit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Credit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
