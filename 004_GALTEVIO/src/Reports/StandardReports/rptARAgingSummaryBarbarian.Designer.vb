Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptARAgingSummaryBarbarian
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "ActiveReports Designer generated code"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptARAgingSummaryBarbarian))
		Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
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
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PageHeader1
		'
		Me.PageHeader1.CanShrink = True
		Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Label8, Me.Label9, Me.Label10})
		Me.PageHeader1.Height = 0.2!
		Me.PageHeader1.Name = "PageHeader1"
		'
		'Label1
		'
		Me.Label1.Height = 0.2!
		Me.Label1.HyperLink = Nothing
		Me.Label1.Left = 0!
		Me.Label1.Name = "Label1"
		Me.Label1.Style = ""
		Me.Label1.Text = "AR Type"
		Me.Label1.Top = 0!
		Me.Label1.Width = 1.0!
		'
		'Label2
		'
		Me.Label2.Height = 0.2!
		Me.Label2.HyperLink = Nothing
		Me.Label2.Left = 1.031!
		Me.Label2.Name = "Label2"
		Me.Label2.Style = ""
		Me.Label2.Text = "Affiliate Company Code"
		Me.Label2.Top = 0!
		Me.Label2.Width = 1.594!
		'
		'Label3
		'
		Me.Label3.Height = 0.2!
		Me.Label3.HyperLink = Nothing
		Me.Label3.Left = 5.874!
		Me.Label3.Name = "Label3"
		Me.Label3.Style = ""
		Me.Label3.Text = "Customer Code"
		Me.Label3.Top = 0!
		Me.Label3.Width = 1.521!
		'
		'Label4
		'
		Me.Label4.Height = 0.2!
		Me.Label4.HyperLink = Nothing
		Me.Label4.Left = 10.249!
		Me.Label4.Name = "Label4"
		Me.Label4.Style = ""
		Me.Label4.Text = "Transaction Amount"
		Me.Label4.Top = 0!
		Me.Label4.Width = 2.375!
		'
		'Label5
		'
		Me.Label5.Height = 0.2!
		Me.Label5.HyperLink = Nothing
		Me.Label5.Left = 2.625!
		Me.Label5.Name = "Label5"
		Me.Label5.Style = ""
		Me.Label5.Text = "Local GL Account Code"
		Me.Label5.Top = 0!
		Me.Label5.Width = 1.604!
		'
		'Label6
		'
		Me.Label6.Height = 0.2!
		Me.Label6.HyperLink = Nothing
		Me.Label6.Left = 4.229!
		Me.Label6.Name = "Label6"
		Me.Label6.Style = ""
		Me.Label6.Text = "Selronor GL Account Code"
		Me.Label6.Top = 0!
		Me.Label6.Width = 1.645!
		'
		'Label7
		'
		Me.Label7.Height = 0.2!
		Me.Label7.HyperLink = Nothing
		Me.Label7.Left = 7.395!
		Me.Label7.Name = "Label7"
		Me.Label7.Style = ""
		Me.Label7.Text = "Debit Credit Indicator"
		Me.Label7.Top = 0!
		Me.Label7.Width = 1.427!
		'
		'Label8
		'
		Me.Label8.Height = 0.2!
		Me.Label8.HyperLink = Nothing
		Me.Label8.Left = 8.822001!
		Me.Label8.Name = "Label8"
		Me.Label8.Style = ""
		Me.Label8.Text = "Transaction Currency"
		Me.Label8.Top = 0!
		Me.Label8.Width = 1.427!
		'
		'Label9
		'
		Me.Label9.Height = 0.2!
		Me.Label9.HyperLink = Nothing
		Me.Label9.Left = 12.624!
		Me.Label9.Name = "Label9"
		Me.Label9.Style = ""
		Me.Label9.Text = "Holding Currency"
		Me.Label9.Top = 0!
		Me.Label9.Width = 1.76!
		'
		'Label10
		'
		Me.Label10.Height = 0.2!
		Me.Label10.HyperLink = Nothing
		Me.Label10.Left = 14.384!
		Me.Label10.Name = "Label10"
		Me.Label10.Style = ""
		Me.Label10.Text = "Holding Company Transaction Amount"
		Me.Label10.Top = 0!
		Me.Label10.Width = 2.531001!
		'
		'Detail1
		'
		Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10})
		Me.Detail1.Height = 0.2104167!
		Me.Detail1.KeepTogether = True
		Me.Detail1.Name = "Detail1"
		'
		'TextBox1
		'
		Me.TextBox1.DataField = "APType"
		Me.TextBox1.Height = 0.2!
		Me.TextBox1.Left = 0!
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Text = Nothing
		Me.TextBox1.Top = 0!
		Me.TextBox1.Width = 1.031!
		'
		'TextBox2
		'
		Me.TextBox2.DataField = "AffiliateCompanyCode"
		Me.TextBox2.Height = 0.2!
		Me.TextBox2.Left = 1.031!
		Me.TextBox2.Name = "TextBox2"
		Me.TextBox2.Text = Nothing
		Me.TextBox2.Top = 0!
		Me.TextBox2.Width = 1.594!
		'
		'TextBox3
		'
		Me.TextBox3.DataField = "CustomerID"
		Me.TextBox3.Height = 0.2!
		Me.TextBox3.Left = 5.874!
		Me.TextBox3.Name = "TextBox3"
		Me.TextBox3.Text = Nothing
		Me.TextBox3.Top = 0!
		Me.TextBox3.Width = 1.521!
		'
		'TextBox4
		'
		Me.TextBox4.DataField = "AmountInTransactionCurrency"
		Me.TextBox4.Height = 0.2!
		Me.TextBox4.Left = 10.249!
		Me.TextBox4.Name = "TextBox4"
		Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
		Me.TextBox4.Text = Nothing
		Me.TextBox4.Top = 0!
		Me.TextBox4.Width = 2.375!
		'
		'TextBox5
		'
		Me.TextBox5.DataField = "LocalGLAccountCode"
		Me.TextBox5.Height = 0.2!
		Me.TextBox5.Left = 2.625!
		Me.TextBox5.Name = "TextBox5"
		Me.TextBox5.Text = Nothing
		Me.TextBox5.Top = 0!
		Me.TextBox5.Width = 1.604!
		'
		'TextBox6
		'
		Me.TextBox6.DataField = "SelronorGLAccountCode"
		Me.TextBox6.Height = 0.2!
		Me.TextBox6.Left = 4.229!
		Me.TextBox6.Name = "TextBox6"
		Me.TextBox6.Text = Nothing
		Me.TextBox6.Top = 0!
		Me.TextBox6.Width = 1.645!
		'
		'TextBox7
		'
		Me.TextBox7.DataField = "DebitCreditIndicator"
		Me.TextBox7.Height = 0.2!
		Me.TextBox7.Left = 7.395!
		Me.TextBox7.Name = "TextBox7"
		Me.TextBox7.Text = Nothing
		Me.TextBox7.Top = 0!
		Me.TextBox7.Width = 1.427!
		'
		'TextBox8
		'
		Me.TextBox8.DataField = "TransactionCurrency"
		Me.TextBox8.Height = 0.2!
		Me.TextBox8.Left = 8.822001!
		Me.TextBox8.Name = "TextBox8"
		Me.TextBox8.Text = Nothing
		Me.TextBox8.Top = 0!
		Me.TextBox8.Width = 1.427!
		'
		'TextBox9
		'
		Me.TextBox9.DataField = "HoldingCompanyCurrency"
		Me.TextBox9.Height = 0.2!
		Me.TextBox9.Left = 12.624!
		Me.TextBox9.Name = "TextBox9"
		Me.TextBox9.Text = Nothing
		Me.TextBox9.Top = 0!
		Me.TextBox9.Width = 1.76!
		'
		'TextBox10
		'
		Me.TextBox10.DataField = "AmountInHoldingCompanyCurrency"
		Me.TextBox10.Height = 0.2!
		Me.TextBox10.Left = 14.384!
		Me.TextBox10.Name = "TextBox10"
		Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
		Me.TextBox10.Text = Nothing
		Me.TextBox10.Top = 0!
		Me.TextBox10.Width = 2.531001!
		'
		'PageFooter1
		'
		Me.PageFooter1.Height = 0!
		Me.PageFooter1.Name = "PageFooter1"
		'
		'ReportHeader1
		'
		Me.ReportHeader1.Height = 0!
		Me.ReportHeader1.Name = "ReportHeader1"
		'
		'ReportFooter1
		'
		Me.ReportFooter1.Height = 0!
		Me.ReportFooter1.Name = "ReportFooter1"
		'
		'rptARAgingSummaryBarbarian
		'
		Me.MasterReport = False
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 17.313!
		Me.Sections.Add(Me.ReportHeader1)
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.PageFooter1)
		Me.Sections.Add(Me.ReportFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
						"l; font-size: 10pt; color: Black", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
						"lic", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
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
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

End Class
End Namespace
