Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptGLGeneralLedgerSummary
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
		End If
		MyBase.Dispose(disposing)
	End Sub


	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PageHeader
		'
		Me.PageHeader.CanShrink = True
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6})
		Me.PageHeader.Height = 0.28125!
		Me.PageHeader.Name = "PageHeader"
		'
		'TextBox1
		'
		Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox1.CanShrink = True
		Me.TextBox1.Height = 0.18!
		Me.TextBox1.Left = 0.0!
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Style = "font-size: 8.25pt; ddo-char-set: 0"
		Me.TextBox1.Text = "GL Account"
		Me.TextBox1.Top = 0.062!
		Me.TextBox1.Width = 2.823!
		'
		'TextBox2
		'
		Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox2.CanShrink = True
		Me.TextBox2.Height = 0.18!
		Me.TextBox2.Left = 2.823!
		Me.TextBox2.Name = "TextBox2"
		Me.TextBox2.Style = "font-size: 7pt; text-align: center"
		Me.TextBox2.Text = "Starting Balance"
		Me.TextBox2.Top = 0.062!
		Me.TextBox2.Width = 0.9890001!
		'
		'TextBox3
		'
		Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox3.CanShrink = True
		Me.TextBox3.Height = 0.18!
		Me.TextBox3.Left = 3.812!
		Me.TextBox3.Name = "TextBox3"
		Me.TextBox3.Style = "font-size: 7pt; text-align: center; ddo-char-set: 0"
		Me.TextBox3.Text = "Total Debit"
		Me.TextBox3.Top = 0.062!
		Me.TextBox3.Width = 0.9270003!
		'
		'TextBox4
		'
		Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox4.CanShrink = True
		Me.TextBox4.Height = 0.18!
		Me.TextBox4.Left = 4.739!
		Me.TextBox4.Name = "TextBox4"
		Me.TextBox4.Style = "font-size: 7pt; text-align: center; ddo-char-set: 0"
		Me.TextBox4.Text = "Total Credit"
		Me.TextBox4.Top = 0.062!
		Me.TextBox4.Width = 0.875!
		'
		'TextBox5
		'
		Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox5.CanShrink = True
		Me.TextBox5.Height = 0.18!
		Me.TextBox5.Left = 5.614!
		Me.TextBox5.Name = "TextBox5"
		Me.TextBox5.Style = "font-size: 7pt; text-align: center; ddo-char-set: 0"
		Me.TextBox5.Text = "Total Amount"
		Me.TextBox5.Top = 0.062!
		Me.TextBox5.Width = 0.927!
		'
		'TextBox6
		'
		Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox6.CanShrink = True
		Me.TextBox6.Height = 0.18!
		Me.TextBox6.Left = 6.541!
		Me.TextBox6.Name = "TextBox6"
		Me.TextBox6.Style = "font-size: 7pt; text-align: center; ddo-char-set: 0"
		Me.TextBox6.Text = "Ending Balance"
		Me.TextBox6.Top = 0.062!
		Me.TextBox6.Width = 0.9590001!
		'
		'Detail
		'
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12})
		Me.Detail.Height = 0.21875!
		Me.Detail.KeepTogether = True
		Me.Detail.Name = "Detail"
		'
		'TextBox7
		'
		Me.TextBox7.CanShrink = True
		Me.TextBox7.DataField = "AccountFullName"
		Me.TextBox7.Height = 0.18!
		Me.TextBox7.Left = 0.0!
		Me.TextBox7.Name = "TextBox7"
		Me.TextBox7.Style = "font-size: 8.25pt; ddo-char-set: 0"
		Me.TextBox7.Tag = "Detail"
		Me.TextBox7.Text = Nothing
		Me.TextBox7.Top = 0.022!
		Me.TextBox7.Width = 2.823!
		'
		'TextBox8
		'
		Me.TextBox8.CanShrink = True
		Me.TextBox8.DataField = "EndingBal"
		Me.TextBox8.Height = 0.18!
		Me.TextBox8.Left = 6.541!
		Me.TextBox8.Name = "TextBox8"
		Me.TextBox8.OutputFormat = "n"
		Me.TextBox8.Style = "font-size: 7pt; text-align: right; ddo-char-set: 0"
		Me.TextBox8.Tag = "Detail"
		Me.TextBox8.Text = Nothing
		Me.TextBox8.Top = 0.022!
		Me.TextBox8.Width = 0.9590001!
		'
		'TextBox9
		'
		Me.TextBox9.CanShrink = True
		Me.TextBox9.DataField = "StartingBal"
		Me.TextBox9.Height = 0.18!
		Me.TextBox9.Left = 2.823!
		Me.TextBox9.Name = "TextBox9"
		Me.TextBox9.OutputFormat = "n"
		Me.TextBox9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 0"
		Me.TextBox9.Tag = "Detail"
		Me.TextBox9.Text = Nothing
		Me.TextBox9.Top = 0.022!
		Me.TextBox9.Width = 0.9890001!
		'
		'TextBox10
		'
		Me.TextBox10.CanShrink = True
		Me.TextBox10.DataField = "TotalDebit"
		Me.TextBox10.Height = 0.18!
		Me.TextBox10.Left = 3.812!
		Me.TextBox10.Name = "TextBox10"
		Me.TextBox10.OutputFormat = "n"
		Me.TextBox10.Style = "font-size: 7pt; text-align: right; ddo-char-set: 0"
		Me.TextBox10.Tag = "Detail"
		Me.TextBox10.Text = Nothing
		Me.TextBox10.Top = 0.022!
		Me.TextBox10.Width = 0.927!
		'
		'TextBox11
		'
		Me.TextBox11.CanShrink = True
		Me.TextBox11.DataField = "TotalCredit"
		Me.TextBox11.Height = 0.18!
		Me.TextBox11.Left = 4.739!
		Me.TextBox11.Name = "TextBox11"
		Me.TextBox11.OutputFormat = "n"
		Me.TextBox11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 0"
		Me.TextBox11.Tag = "Detail"
		Me.TextBox11.Text = Nothing
		Me.TextBox11.Top = 0.022!
		Me.TextBox11.Width = 0.875!
		'
		'TextBox12
		'
		Me.TextBox12.CountNullValues = True
		Me.TextBox12.DataField = "TotalAmount"
		Me.TextBox12.Height = 0.18!
		Me.TextBox12.Left = 5.614!
		Me.TextBox12.Name = "TextBox12"
		Me.TextBox12.OutputFormat = "n"
		Me.TextBox12.Style = "font-size: 7pt; text-align: right; ddo-char-set: 0"
		Me.TextBox12.Tag = "Detail"
		Me.TextBox12.Text = Nothing
		Me.TextBox12.Top = 0.022!
		Me.TextBox12.Width = 0.927!
		'
		'PageFooter
		'
		Me.PageFooter.Height = 0.0!
		Me.PageFooter.Name = "PageFooter"
		'
		'ReportHeader
		'
		Me.ReportHeader.Height = 0.0!
		Me.ReportHeader.Name = "ReportHeader"
		'
		'ReportFooter
		'
		Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17})
		Me.ReportFooter.Height = 0.2395833!
		Me.ReportFooter.Name = "ReportFooter"
		'
		'TextBox13
		'
		Me.TextBox13.CanShrink = True
		Me.TextBox13.Height = 0.18!
		Me.TextBox13.Left = 1.718!
		Me.TextBox13.Name = "TextBox13"
		Me.TextBox13.Style = "font-size: 7pt; text-align: right"
		Me.TextBox13.Text = "Totals:"
		Me.TextBox13.Top = 0.006999999!
		Me.TextBox13.Width = 2.094!
		'
		'TextBox14
		'
		Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox14.CanShrink = True
		Me.TextBox14.DataField = "TotalDebit"
		Me.TextBox14.Height = 0.18!
		Me.TextBox14.Left = 3.812!
		Me.TextBox14.Name = "TextBox14"
		Me.TextBox14.OutputFormat = "n"
		Me.TextBox14.Style = "font-size: 7pt; text-align: right"
		Me.TextBox14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.TextBox14.Text = Nothing
		Me.TextBox14.Top = 0.006999999!
		Me.TextBox14.Width = 0.927!
		'
		'TextBox15
		'
		Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox15.CanShrink = True
		Me.TextBox15.DataField = "TotalCredit"
		Me.TextBox15.Height = 0.18!
		Me.TextBox15.Left = 4.739!
		Me.TextBox15.Name = "TextBox15"
		Me.TextBox15.OutputFormat = "n"
		Me.TextBox15.Style = "font-size: 7pt; text-align: right"
		Me.TextBox15.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.TextBox15.Text = Nothing
		Me.TextBox15.Top = 0.006999999!
		Me.TextBox15.Width = 0.875!
		'
		'TextBox16
		'
		Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox16.CanShrink = True
		Me.TextBox16.DataField = "TotalAmount"
		Me.TextBox16.Height = 0.18!
		Me.TextBox16.Left = 5.614!
		Me.TextBox16.Name = "TextBox16"
		Me.TextBox16.OutputFormat = "n"
		Me.TextBox16.Style = "font-size: 7pt; text-align: right"
		Me.TextBox16.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.TextBox16.Text = Nothing
		Me.TextBox16.Top = 0.006999999!
		Me.TextBox16.Width = 0.927!
		'
		'TextBox17
		'
		Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox17.CanShrink = True
		Me.TextBox17.DataField = "EndingBal"
		Me.TextBox17.Height = 0.18!
		Me.TextBox17.Left = 6.541!
		Me.TextBox17.Name = "TextBox17"
		Me.TextBox17.OutputFormat = "n"
		Me.TextBox17.Style = "font-size: 7pt; text-align: right"
		Me.TextBox17.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.TextBox17.Text = Nothing
		Me.TextBox17.Top = 0.007000001!
		Me.TextBox17.Width = 0.9590001!
		'
		'rptGLGeneralLedgerSummary
		'
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.5!
		Me.Sections.Add(Me.ReportHeader)
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.PageFooter)
		Me.Sections.Add(Me.ReportFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
			"l; font-size: 10pt; color: Black", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
			"lic", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
    Public WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
