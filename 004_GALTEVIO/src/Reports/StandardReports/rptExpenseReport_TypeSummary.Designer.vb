Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptExpenseReport_TypeSummary.
''' </summary>
Partial Class rptExpenseReport_TypeSummary
	Inherits GrapeCity.ActiveReports.SectionReport

	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptExpenseReport_TypeSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field6, Me.Field11})
        Me.Detail.Height = 0.1875!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'Field6
        '
        Me.Field6.Border.BottomColor = System.Drawing.Color.Black
        Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.LeftColor = System.Drawing.Color.Black
        Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.RightColor = System.Drawing.Color.Black
        Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.TopColor = System.Drawing.Color.Black
        Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.DataField = "Description"
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 0.0!
        Me.Field6.Name = "Field6"
        Me.Field6.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field6.Text = "ExpenseType"
        Me.Field6.Top = 0.0!
        Me.Field6.Width = 1.53125!
        '
        'Field11
        '
        Me.Field11.Border.BottomColor = System.Drawing.Color.Black
        Me.Field11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.Border.LeftColor = System.Drawing.Color.Black
        Me.Field11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.Border.RightColor = System.Drawing.Color.Black
        Me.Field11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.Border.TopColor = System.Drawing.Color.Black
        Me.Field11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.DataField = "TotalCost"
        Me.Field11.Height = 0.1875!
        Me.Field11.Left = 1.53125!
        Me.Field11.Name = "Field11"
        Me.Field11.OutputFormat = resources.GetString("Field11.OutputFormat")
        Me.Field11.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field11.Text = "ActualCost"
        Me.Field11.Top = 0.0!
        Me.Field11.Width = 0.9375!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label5, Me.Label10})
        Me.PageHeader.Height = 0.1666667!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Height = 0.15625!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.0!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "color: rgb(255,255,255); ddo-char-set: 1; background-color: rgb(0,0,0); font-size:" & _
            " 8pt; "
        Me.Label5.Text = " Expense Type"
        Me.Label5.Top = 0.0!
        Me.Label5.Width = 1.53125!
        '
        'Label10
        '
        Me.Label10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Height = 0.15625!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 1.53125!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "color: rgb(255,255,255); ddo-char-set: 1; text-align: center; background-color: rg" & _
            "b(0,0,0); font-size: 8pt; "
        Me.Label10.Text = "Total Cost"
        Me.Label10.Top = 0.0!
        Me.Label10.Width = 0.9375!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptExpenseReport_TypeSummary
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 2.479167!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" & _
                    "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" & _
                    "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
