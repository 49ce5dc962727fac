Namespace Reports.StandardReports
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptFinancialMCUnrealized
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'Required by the ActiveReports Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptFinancialMCUnrealized))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8, Label9, Label10, Label11})
        Me.PageHeader1.Height = 0.41!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Label1
        '
        Label1.Height = 0.408!
        Label1.HyperLink = Nothing
        Label1.Left = 0!
        Label1.Name = "Label1"
        Label1.Style = ""
        Label1.Tag = "heading"
        Label1.Text = "Type"
        Label1.Top = 0!
        Label1.Width = 1!
        '
        'Label2
        '
        Label2.Height = 0.408!
        Label2.HyperLink = Nothing
        Label2.Left = 1.0!
        Label2.Name = "Label2"
        Label2.Style = ""
        Label2.Tag = "heading"
        Label2.Text = "Date"
        Label2.Top = 0!
        Label2.Width = 0.9170001!
        '
        'Label3
        '
        Label3.Height = 0.408!
        Label3.HyperLink = Nothing
        Label3.Left = 3.611!
        Label3.Name = "Label3"
        Label3.Style = ""
        Label3.Tag = "heading"
        Label3.Text = "Ref"
        Label3.Top = 0!
        Label3.Width = 1.167!
        '
        'Label4
        '
        Label4.Height = 0.408!
        Label4.HyperLink = Nothing
        Label4.Left = 1.917!
        Label4.Name = "Label4"
        Label4.Style = ""
        Label4.Tag = "heading"
        Label4.Text = "Name"
        Label4.Top = 0!
        Label4.Width = 1.688!
        '
        'Label5
        '
        Label5.Height = 0.408!
        Label5.HyperLink = Nothing
        Label5.Left = 6.044!
        Label5.Name = "Label5"
        Label5.Style = ""
        Label5.Tag = "heading"
        Label5.Text = "Open Amount"
        Label5.Top = 0!
        Label5.Width = 1.057!
        '
        'Label6
        '
        Label6.Height = 0.408!
        Label6.HyperLink = Nothing
        Label6.Left = 7.101!
        Label6.Name = "Label6"
        Label6.Style = ""
        Label6.Tag = "heading"
        Label6.Text = "Currency"
        Label6.Top = 0!
        Label6.Width = 0.7189994!
        '
        'Label7
        '
        Label7.Height = 0.408!
        Label7.HyperLink = Nothing
        Label7.Left = 7.82!
        Label7.Name = "Label7"
        Label7.Style = ""
        Label7.Tag = "heading"
        Label7.Text = "Invoice Rate"
        Label7.Top = 0!
        Label7.Width = 1!
        '
        'Label8
        '
        Label8.Height = 0.408!
        Label8.HyperLink = Nothing
        Label8.Left = 8.823!
        Label8.Name = "Label8"
        Label8.Style = ""
        Label8.Tag = "heading"
        Label8.Text = "HC Amount"
        Label8.Top = 0.002!
        Label8.Width = 1.01!
        '
        'Label9
        '
        Label9.Height = 0.408!
        Label9.HyperLink = Nothing
        Label9.Left = 4.777999!
        Label9.Name = "Label9"
        Label9.Style = ""
        Label9.Tag = "heading"
        Label9.Text = "Unrealized G/L"
        Label9.Top = 0!
        Label9.Width = 1.266!
        '
        'Label10
        '
        Label10.Height = 0.408!
        Label10.HyperLink = Nothing
        Label10.Left = 9.833!
        Label10.Name = "Label10"
        Label10.Style = ""
        Label10.Tag = "heading"
        Label10.Text = "Payment Rate"
        Label10.Top = 0!
        Label10.Width = 1!
        '
        'Label11
        '
        Label11.Height = 0.408!
        Label11.HyperLink = Nothing
        Label11.Left = 10.833!
        Label11.Name = "Label11"
        Label11.Style = ""
        Label11.Tag = "heading"
        Label11.Text = "HC Amount (Pay Rate)"
        Label11.Top = 0!
        Label11.Width = 1.138001!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox12, TextBox13})
        Me.Detail1.Height = 0.2!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'TextBox1
        '
        TextBox1.DataField = "DisplayDate"
        TextBox1.Height = 0.2!
        TextBox1.Left = 0.997!
        TextBox1.Name = "TextBox1"
        TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        TextBox1.Tag = "detail"
        TextBox1.Text = Nothing
        TextBox1.Top = 0!
        TextBox1.Width = 0.9200001!
        '
        'TextBox2
        '
        TextBox2.DataField = "TypeName"
        TextBox2.Height = 0.2!
        TextBox2.Left = 0!
        TextBox2.Name = "TextBox2"
        TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        TextBox2.Tag = "detail"
        TextBox2.Text = Nothing
        TextBox2.Top = 0!
        TextBox2.Width = 0.997!
        '
        'TextBox3
        '
        TextBox3.DataField = "InvoiceNumber"
        TextBox3.Height = 0.2!
        TextBox3.Left = 3.608!
        TextBox3.Name = "TextBox3"
        TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        TextBox3.Tag = "detail"
        TextBox3.Text = Nothing
        TextBox3.Top = 0!
        TextBox3.Width = 1.17!
        '
        'TextBox4
        '
        TextBox4.DataField = "Description"
        TextBox4.Height = 0.2!
        TextBox4.Left = 1.92!
        TextBox4.Name = "TextBox4"
        TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        TextBox4.Tag = "detail"
        TextBox4.Text = Nothing
        TextBox4.Top = 0!
        TextBox4.Width = 1.691!
        '
        'TextBox5
        '
        TextBox5.DataField = "Gain"
        TextBox5.Height = 0.2!
        TextBox5.Left = 4.768!
        TextBox5.Name = "TextBox5"
        TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        TextBox5.Tag = "detail"
        TextBox5.Text = Nothing
        TextBox5.Top = 0!
        TextBox5.Width = 1.276!
        '
        'TextBox6
        '
        TextBox6.DataField = "Amount"
        TextBox6.Height = 0.2!
        TextBox6.Left = 6.044!
        TextBox6.Name = "TextBox6"
        TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        TextBox6.Tag = "detail"
        TextBox6.Text = Nothing
        TextBox6.Top = 0!
        TextBox6.Width = 1.067!
        '
        'TextBox7
        '
        TextBox7.DataField = "CurrencyID"
        TextBox7.Height = 0.2!
        TextBox7.Left = 7.111001!
        TextBox7.Name = "TextBox7"
        TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        TextBox7.Tag = "detail"
        TextBox7.Text = Nothing
        TextBox7.Top = 0!
        TextBox7.Width = 0.7089995!
        '
        'TextBox8
        '
        TextBox8.DataField = "InvoiceExchangeRate"
        TextBox8.Height = 0.2!
        TextBox8.Left = 7.82!
        TextBox8.Name = "TextBox8"
        TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        TextBox8.Tag = "detail"
        TextBox8.Text = Nothing
        TextBox8.Top = 0!
        TextBox8.Width = 1.000001!
        '
        'TextBox9
        '
        TextBox9.DataField = "HIAmount"
        TextBox9.Height = 0.2!
        TextBox9.Left = 8.81!
        TextBox9.Name = "TextBox9"
        TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
        TextBox9.Tag = "detail"
        TextBox9.Text = Nothing
        TextBox9.Top = 0!
        TextBox9.Width = 1.022999!
        '
        'TextBox12
        '
        TextBox12.DataField = "PaymentExchangeRate"
        TextBox12.Height = 0.2!
        TextBox12.Left = 9.833!
        TextBox12.Name = "TextBox12"
        TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        TextBox12.Tag = "detail"
        TextBox12.Text = Nothing
        TextBox12.Top = 0!
        TextBox12.Width = 1.000001!
        '
        'TextBox13
        '
        TextBox13.DataField = "HPAmount"
        TextBox13.Height = 0.2!
        TextBox13.Left = 10.833!
        TextBox13.Name = "TextBox13"
        TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        TextBox13.Tag = "detail"
        TextBox13.Text = Nothing
        TextBox13.Top = 0!
        TextBox13.Width = 1.138001!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {TextBox10, TextBox11, TextBox14})
        Me.ReportFooter1.Height = 0.25!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'TextBox10
        '
        TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        TextBox10.DataField = "Gain"
        TextBox10.Height = 0.2!
        TextBox10.Left = 4.788!
        TextBox10.Name = "TextBox10"
        TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        TextBox10.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        TextBox10.Tag = "detail"
        TextBox10.Text = Nothing
        TextBox10.Top = 0.02!
        TextBox10.Width = 1.253!
        '
        'TextBox11
        '
        TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        TextBox11.DataField = "HIAmount"
        TextBox11.Height = 0.2!
        TextBox11.Left = 8.75!
        TextBox11.Name = "TextBox11"
        TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        TextBox11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        TextBox11.Tag = "detail"
        TextBox11.Text = Nothing
        TextBox11.Top = 0.02!
        TextBox11.Width = 1.18!
        '
        'TextBox14
        '
        TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        TextBox14.DataField = "HPAmount"
        TextBox14.Height = 0.2!
        TextBox14.Left = 10.791!
        TextBox14.Name = "TextBox14"
        TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        TextBox14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        TextBox14.Tag = "detail"
        TextBox14.Text = Nothing
        TextBox14.Top = 0!
        TextBox14.Width = 1.18!
        '
        'rptFinancialMCUnrealized
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.97133!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f" &
                    "ont-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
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
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
