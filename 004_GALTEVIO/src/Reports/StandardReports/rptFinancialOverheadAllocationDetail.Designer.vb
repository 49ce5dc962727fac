Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptFinancialOverheadAllocationDetail

  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
    End If
    MyBase.Dispose(disposing)
  End Sub

  'NOTE: The following procedure is required by the ActiveReports Designer
  'It can be modified using the ActiveReports Designer.
  'Do not modify it using the code editor.
  <Global.System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptFinancialOverheadAllocationDetail))
    Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
    Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
    Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupAccountType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtAccountTypeGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
    CType(Me.txtGroupAccountType, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtAccountTypeGroupFooter, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'PageHeader1
    '
    Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5})
    Me.PageHeader1.Height = 0.1770834!
    Me.PageHeader1.Name = "PageHeader1"
    '
    'TextBox1
    '
    Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox1.Height = 0.16!
    Me.TextBox1.Left = 0.0!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "font-weight: normal; text-align: left"
    Me.TextBox1.Tag = "Heading"
    Me.TextBox1.Text = "Posting Date"
    Me.TextBox1.Top = 0.0!
    Me.TextBox1.Width = 0.7!
    '
    'TextBox2
    '
    Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox2.Height = 0.16!
    Me.TextBox2.Left = 0.7!
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Style = "font-weight: normal; text-align: left"
    Me.TextBox2.Tag = "Heading"
    Me.TextBox2.Text = "Account Name"
    Me.TextBox2.Top = 0.0!
    Me.TextBox2.Width = 2.0!
    '
    'TextBox3
    '
    Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Height = 0.16!
    Me.TextBox3.Tag = "Heading"
    Me.TextBox3.Left = 2.7!
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.Style = "font-weight: normal; text-align: left"
    Me.TextBox3.Text = "Reference"
    Me.TextBox3.Top = 0.0!
    Me.TextBox3.Width = 1.2!
    '
    'TextBox4
    '
    Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Height = 0.16!
    Me.TextBox4.Left = 3.9!
    Me.TextBox4.Name = "TextBox4"
    Me.TextBox4.Style = "font-weight: normal; text-align: left"
    Me.TextBox4.Tag = "Heading"
    Me.TextBox4.Text = "Transaction Memo"
    Me.TextBox4.Top = 0.0!
    Me.TextBox4.Width = 2.4!
    '
    'TextBox5
    '
    Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Height = 0.16!
    Me.TextBox5.Left = 6.3!
    Me.TextBox5.Name = "TextBox5"
    Me.TextBox5.Style = "font-weight: normal; text-align: center"
    Me.TextBox5.Tag = "Heading"
    Me.TextBox5.Text = "Transaction Amount"
    Me.TextBox5.Top = 0.0!
    Me.TextBox5.Width = 1.1!
    '
    'Detail1
    '
    Me.Detail1.ColumnSpacing = 0.0!
    Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10})
    Me.Detail1.Height = 0.15625!
    Me.Detail1.Name = "Detail1"
    '
    'TextBox6
    '
    Me.TextBox6.DataField = "TransactionDate"
    Me.TextBox6.Height = 0.13!
    Me.TextBox6.Left = 0.0!
    Me.TextBox6.Name = "TextBox6"
    Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
    Me.TextBox6.Tag = "detail"
    Me.TextBox6.Text = Nothing
    Me.TextBox6.Top = 0.0!
    Me.TextBox6.Width = 0.7!
    '
    'TextBox7
    '
    Me.TextBox7.DataField = "AccountName"
    Me.TextBox7.Height = 0.13!
    Me.TextBox7.Left = 0.7!
    Me.TextBox7.Name = "TextBox7"
    Me.TextBox7.Style = "text-align: left"
    Me.TextBox7.Tag = "detail"
    Me.TextBox7.Top = 0.0!
    Me.TextBox7.Width = 2.0!
    '
    'TextBox8
    '
    Me.TextBox8.DataField = "Reference"
    Me.TextBox8.Height = 0.13!
    Me.TextBox8.Left = 2.7!
    Me.TextBox8.Name = "TextBox8"
    Me.TextBox8.Style = "text-align: left"
    Me.TextBox8.Tag = "detail"
    Me.TextBox8.Text = Nothing
    Me.TextBox8.Top = 0.0!
    Me.TextBox8.Width = 1.2!
    '
    'TextBox9
    '
    Me.TextBox9.DataField = "Memo"
    Me.TextBox9.Height = 0.13!
    Me.TextBox9.Left = 3.9!
    Me.TextBox9.Name = "TextBox9"
    Me.TextBox9.Style = "text-align: left"
    Me.TextBox9.Tag = "detail"
    Me.TextBox9.Text = Nothing
    Me.TextBox9.Top = 0.0!
    Me.TextBox9.Width = 2.4!
    '
    'TextBox10
    '
    Me.TextBox10.DataField = "Amount"
    Me.TextBox10.Height = 0.13!
    Me.TextBox10.Left = 6.3!
    Me.TextBox10.Name = "TextBox10"
    Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
    Me.TextBox10.Style = "text-align: right"
    Me.TextBox10.Tag = "detail"
    Me.TextBox10.Text = Nothing
    Me.TextBox10.Top = 0.0!
    Me.TextBox10.Width = 1.1!
    '
    'PageFooter1
    '
    Me.PageFooter1.Height = 0.0!
    Me.PageFooter1.Name = "PageFooter1"
    '
    'TextBox11
    '
    Me.TextBox11.Height = 0.13!
    Me.TextBox11.Left = 5.29!
    Me.TextBox11.Name = "TextBox11"
    Me.TextBox11.Style = "font-weight: bold; text-align: right"
    Me.TextBox11.Text = "Grand Total"
    Me.TextBox11.Top = 0.0!
    Me.TextBox11.Width = 0.9700003!
    '
    'TextBox12
    '
    Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox12.DataField = "Amount"
    Me.TextBox12.Height = 0.13!
    Me.TextBox12.Left = 6.3!
    Me.TextBox12.Name = "TextBox12"
    Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
    Me.TextBox12.Style = "text-align: right"
    Me.TextBox12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.TextBox12.Text = Nothing
    Me.TextBox12.Top = 0.0!
    Me.TextBox12.Width = 1.1!
    '
    'ReportHeader1
    '
    Me.ReportHeader1.Height = 0.03125!
    Me.ReportHeader1.Name = "ReportHeader1"
    '
    'ReportFooter1
    '
    Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox12, Me.TextBox11})
    Me.ReportFooter1.Height = 0.25!
    Me.ReportFooter1.Name = "ReportFooter1"
    '
    'GroupHeader1
    '
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox13, Me.txtGroupAccountType})
    Me.GroupHeader1.DataField = "AccountType"
    Me.GroupHeader1.Height = 0.25!
    Me.GroupHeader1.Name = "GroupHeader1"
    '
    'TextBox13
    '
    Me.TextBox13.Height = 0.16!
    Me.TextBox13.Left = 0.0!
    Me.TextBox13.Name = "TextBox13"
    Me.TextBox13.Style = "font-weight: bold; text-align: right"
    Me.TextBox13.Text = "Account Type :"
    Me.TextBox13.Top = 0.0!
    Me.TextBox13.Width = 0.85!
    '
    'txtGroupAccountType
    '
    Me.txtGroupAccountType.DataField = "AccountType"
    Me.txtGroupAccountType.Height = 0.16!
    Me.txtGroupAccountType.Left = 0.85!
    Me.txtGroupAccountType.Name = "txtGroupAccountType"
    Me.txtGroupAccountType.Style = "font-size: 8.25pt; font-weight: bold"
    Me.txtGroupAccountType.Text = Nothing
    Me.txtGroupAccountType.Top = 0.0!
    Me.txtGroupAccountType.Width = 3.125!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox16, Me.txtAccountTypeGroupFooter})
    Me.GroupFooter1.Height = 0.25!
    Me.GroupFooter1.Name = "GroupFooter1"
    '
    'TextBox16
    '
    Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox16.DataField = "Amount"
    Me.TextBox16.Height = 0.13!
    Me.TextBox16.Left = 6.3!
    Me.TextBox16.Name = "TextBox16"
    Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
    Me.TextBox16.Style = "text-align: right"
    Me.TextBox16.SummaryGroup = "GroupHeader1"
    Me.TextBox16.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.TextBox16.Text = Nothing
    Me.TextBox16.Top = 0.0!
    Me.TextBox16.Width = 1.1!
    '
    'txtAccountTypeGroupFooter
    '
    Me.txtAccountTypeGroupFooter.DataField = "AccountType"
    Me.txtAccountTypeGroupFooter.Height = 0.13!
    Me.txtAccountTypeGroupFooter.Left = 0.0!
    Me.txtAccountTypeGroupFooter.Name = "txtAccountTypeGroupFooter"
    Me.txtAccountTypeGroupFooter.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
    Me.txtAccountTypeGroupFooter.Text = Nothing
    Me.txtAccountTypeGroupFooter.Top = 0.0!
    Me.txtAccountTypeGroupFooter.Width = 6.26!
    '
    'rptFinancialOverheadAllocationDetail
    '
    Me.MasterReport = False
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.5!
    Me.Sections.Add(Me.ReportHeader1)
    Me.Sections.Add(Me.PageHeader1)
    Me.Sections.Add(Me.GroupHeader1)
    Me.Sections.Add(Me.Detail1)
    Me.Sections.Add(Me.GroupFooter1)
    Me.Sections.Add(Me.PageFooter1)
    Me.Sections.Add(Me.ReportFooter1)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; " &
            "color: Black; font-size: 8pt; ddo-char-set: 204", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-weight: bold; font-size: 8pt; ddo-char-set: 204", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-weight: bold; font-style: italic; font-size: 8pt; font-family: ""Arial""; ddo-char-" &
            "set: 186", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-weight: bold; ddo-char-set: 204; font-size: 8pt", "Heading3", "Normal"))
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
    CType(Me.txtGroupAccountType, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtAccountTypeGroupFooter, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub
  Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
  Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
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
  Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
  Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
  Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
  Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtGroupAccountType As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
  Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtAccountTypeGroupFooter As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
