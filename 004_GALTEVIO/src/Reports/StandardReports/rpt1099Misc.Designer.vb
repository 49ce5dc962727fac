Namespace Reports.StandardReports
Partial Class rpt1099Misc
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Private txtPayer1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPayerEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtRecipEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtRecipName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtStreet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtCityState1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtStateEINNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents lblFATCA As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTaxYear As GrapeCity.ActiveReports.SectionReportModel.Label


    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rpt1099Misc))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtPayer1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPayerEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtRecipEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtRecipName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtStreet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtCityState1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtStateEINNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblFATCA = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblTaxYear = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		CType(Me.txtPayer1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPayerEIN1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtRecipEIN1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtRecipName1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtStreet1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCityState1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtStateEINNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanGrow = False
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPayer1, Me.txtPayerEIN1, Me.txtRecipEIN1, Me.txtRecipName1, Me.txtStreet1, Me.txtCityState1, Me.txtAmount1, Me.txtStateEINNumber, Me.lblFATCA, Me.lblTaxYear})
		Me.Detail.Height = 5.5!
		Me.Detail.Name = "Detail"
		'
		'txtPayer1
		'
		Me.txtPayer1.CanGrow = False
		Me.txtPayer1.Height = 1.083!
		Me.txtPayer1.Left = 0.7!
		Me.txtPayer1.Name = "txtPayer1"
		Me.txtPayer1.Style = "font-size: 8pt; vertical-align: bottom; ddo-char-set: 1"
		Me.txtPayer1.Text = Nothing
		Me.txtPayer1.Top = 0.735!
		Me.txtPayer1.Width = 3.17!
		'
		'txtPayerEIN1
		'
		Me.txtPayerEIN1.CanGrow = False
		Me.txtPayerEIN1.Height = 0.4775!
		Me.txtPayerEIN1.Left = 0.7!
		Me.txtPayerEIN1.Name = "txtPayerEIN1"
		Me.txtPayerEIN1.Style = "font-size: 10pt; vertical-align: bottom; ddo-char-set: 0"
		Me.txtPayerEIN1.Text = Nothing
		Me.txtPayerEIN1.Top = 2.05!
		Me.txtPayerEIN1.Width = 1.5!
		'
		'txtRecipEIN1
		'
		Me.txtRecipEIN1.CanGrow = False
		Me.txtRecipEIN1.Height = 0.4775!
		Me.txtRecipEIN1.Left = 2.37!
		Me.txtRecipEIN1.Name = "txtRecipEIN1"
		Me.txtRecipEIN1.Style = "font-size: 10pt; vertical-align: bottom; ddo-char-set: 1"
		Me.txtRecipEIN1.Text = Nothing
		Me.txtRecipEIN1.Top = 2.05!
		Me.txtRecipEIN1.Width = 1.5!
		'
		'txtRecipName1
		'
		Me.txtRecipName1.CanGrow = False
		Me.txtRecipName1.Height = 0.3860002!
		Me.txtRecipName1.Left = 0.7!
		Me.txtRecipName1.Name = "txtRecipName1"
		Me.txtRecipName1.Style = "font-size: 10pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 1; dd" &
    "o-wrap-mode: nowrap"
		Me.txtRecipName1.Text = Nothing
		Me.txtRecipName1.Top = 2.63!
		Me.txtRecipName1.Width = 3.17!
		'
		'txtStreet1
		'
		Me.txtStreet1.CanGrow = False
		Me.txtStreet1.Height = 0.3440001!
		Me.txtStreet1.Left = 0.7!
		Me.txtStreet1.Name = "txtStreet1"
		Me.txtStreet1.Style = "font-size: 8pt; vertical-align: bottom; ddo-char-set: 1"
		Me.txtStreet1.Text = Nothing
		Me.txtStreet1.Top = 3.135!
		Me.txtStreet1.Width = 3.17!
		'
		'txtCityState1
		'
		Me.txtCityState1.CanGrow = False
		Me.txtCityState1.Height = 0.35!
		Me.txtCityState1.Left = 0.7!
		Me.txtCityState1.Name = "txtCityState1"
		Me.txtCityState1.Style = "font-size: 8pt; vertical-align: bottom; ddo-char-set: 1"
		Me.txtCityState1.Text = Nothing
		Me.txtCityState1.Top = 3.6!
		Me.txtCityState1.Width = 3.17!
		'
		'txtAmount1
		'
		Me.txtAmount1.CanGrow = False
		Me.txtAmount1.Height = 0.2!
		Me.txtAmount1.Left = 5.5625!
		Me.txtAmount1.Name = "txtAmount1"
		Me.txtAmount1.OutputFormat = "0.00"
		Me.txtAmount1.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.txtAmount1.Text = Nothing
		Me.txtAmount1.Top = 1.520833!
		Me.txtAmount1.Width = 1.15!
		'
		'txtStateEINNumber
		'
		Me.txtStateEINNumber.CanGrow = False
		Me.txtStateEINNumber.Height = 0.2!
		Me.txtStateEINNumber.Left = 5.406!
		Me.txtStateEINNumber.Name = "txtStateEINNumber"
		Me.txtStateEINNumber.OutputFormat = ""
		Me.txtStateEINNumber.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.txtStateEINNumber.Text = Nothing
		Me.txtStateEINNumber.Top = 4.66!
		Me.txtStateEINNumber.Width = 1.239583!
		'
		'lblFATCA
		'
		Me.lblFATCA.Height = 0.2!
		Me.lblFATCA.HyperLink = Nothing
		Me.lblFATCA.Left = 3.5!
		Me.lblFATCA.Name = "lblFATCA"
		Me.lblFATCA.Style = "text-align: center"
		Me.lblFATCA.Text = "X"
		Me.lblFATCA.Top = 4.273!
		Me.lblFATCA.Visible = False
		Me.lblFATCA.Width = 0.1459999!
		'
		'lblTaxYear
		'
		Me.lblTaxYear.Height = 0.2!
		Me.lblTaxYear.HyperLink = Nothing
		Me.lblTaxYear.Left = 5.562!
		Me.lblTaxYear.Name = "lblTaxYear"
		Me.lblTaxYear.Style = ""
		Me.lblTaxYear.Text = "2022"
		Me.lblTaxYear.Top = 1.29!
		Me.lblTaxYear.Width = 0.4079995!
		'
		'PageHeader
		'
		Me.PageHeader.CanGrow = False
		Me.PageHeader.Height = 0.0!
		Me.PageHeader.Name = "PageHeader"
		Me.PageHeader.Visible = False
		'
		'PageFooter
		'
		Me.PageFooter.CanGrow = False
		Me.PageFooter.Height = 0.0!
		Me.PageFooter.Name = "PageFooter"
		Me.PageFooter.Visible = False
		'
		'rpt1099Misc
		'
		Me.PageSettings.Margins.Bottom = 0.0!
		Me.PageSettings.Margins.Left = 0.0!
		Me.PageSettings.Margins.Right = 0.0!
		Me.PageSettings.Margins.Top = 0.0!
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.989583!
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.PageFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
    "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
    "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		CType(Me.txtPayer1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPayerEIN1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRecipEIN1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRecipName1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtStreet1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCityState1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtStateEINNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
