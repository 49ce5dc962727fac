Namespace Reports.StandardReports
Partial Class rptGLMissingTransactions
   Inherits GALTEVIO.Reports.Framework.ActiveReportBase
   Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents nbrUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLMissingTransactions))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.nbrUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTask, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.nbrUniqueAutoNbr})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        Me.Detail.Tag = "detail"
        '
        'txtTask
        '
        Me.txtTask.DataField = "CompanyName"
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtTask.Tag = "detail"
        Me.txtTask.Text = Nothing
        Me.txtTask.Top = 0!
        Me.txtTask.Width = 1.75!
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "Approver"
        Me.TextBox8.Height = 0.125!
        Me.TextBox8.Left = 5.75!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox8.Tag = "detail"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0!
        Me.TextBox8.Width = 1.604001!
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "Status"
        Me.TextBox9.Height = 0.125!
        Me.TextBox9.Left = 4.5625!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox9.Tag = "detail"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0!
        Me.TextBox9.Width = 1.1875!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "TranDate"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 1.75!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 0.75!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "Amount"
        Me.TextBox11.Height = 0.125!
        Me.TextBox11.Left = 3.625!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox11.Tag = "detail"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0!
        Me.TextBox11.Width = 0.9375!
        '
        'TextBox12
        '
        Me.TextBox12.DataField = "RefNumber"
        Me.TextBox12.Height = 0.125!
        Me.TextBox12.Left = 2.5!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox12.Tag = "detail"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0!
        Me.TextBox12.Width = 1.125!
        '
        'nbrUniqueAutoNbr
        '
        Me.nbrUniqueAutoNbr.DataField = "VoucherID"
        Me.nbrUniqueAutoNbr.Height = 0.125!
        Me.nbrUniqueAutoNbr.Left = 7.354001!
        Me.nbrUniqueAutoNbr.Name = "nbrUniqueAutoNbr"
        Me.nbrUniqueAutoNbr.OutputFormat = resources.GetString("nbrUniqueAutoNbr.OutputFormat")
        Me.nbrUniqueAutoNbr.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.nbrUniqueAutoNbr.Tag = "detail"
        Me.nbrUniqueAutoNbr.Text = Nothing
        Me.nbrUniqueAutoNbr.Top = 0!
        Me.nbrUniqueAutoNbr.Width = 1.0205!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.txtUniqueAutoNbr})
        Me.PageHeader.Height = 0.5729167!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.1875!
        Me.lblTask.Left = 0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Company"
        Me.lblTask.Top = 0.3541667!
        Me.lblTask.Width = 1.75!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 5.75!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Approver"
        Me.TextBox2.Top = 0.3541667!
        Me.TextBox2.Width = 1.604001!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 4.5625!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Status"
        Me.TextBox3.Top = 0.3541667!
        Me.TextBox3.Width = 1.1875!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 3.625!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Amount"
        Me.TextBox4.Top = 0.3541667!
        Me.TextBox4.Width = 0.9375!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 2.5!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Ref Number"
        Me.TextBox5.Top = 0.3541667!
        Me.TextBox5.Width = 1.125!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.1875!
        Me.TextBox6.Left = 1.75!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "Posting Date"
        Me.TextBox6.Top = 0.3541667!
        Me.TextBox6.Width = 0.75!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Height = 0.1875!
        Me.txtUniqueAutoNbr.Left = 7.354001!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtUniqueAutoNbr.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtUniqueAutoNbr.Tag = "heading"
        Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
        Me.txtUniqueAutoNbr.Top = 0.354!
        Me.txtUniqueAutoNbr.Width = 1.0205!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.02083333!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(220, 220, 220)
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox7})
        Me.GroupHeader1.DataField = "Entity"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "Entity"
        Me.TextBox7.Height = 0.1875!
        Me.TextBox7.Left = 0!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0!
        Me.TextBox7.Width = 4.0625!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptGLMissingTransactions
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.418751!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
