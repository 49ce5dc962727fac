Namespace Reports.StandardReports
Partial Public Class rpt1096
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponent()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPayerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPayerAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPayerCity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipientCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipientTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txt1099MiscCheck = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txt1099IntCheck = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txt1099NECCheck = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtPayerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPayerAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPayerCity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRecipientCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRecipientTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt1099MiscCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt1099IntCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt1099NECCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanGrow = False
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPayerName, Me.txtPayerAddress, Me.txtPayerCity, Me.txtContactName, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.txtRecipientCount, Me.TextBox13, Me.txtRecipientTotal, Me.txt1099MiscCheck, Me.txt1099IntCheck, Me.txt1099NECCheck})
        Me.Detail.Height = 5.5!
        Me.Detail.Name = "Detail"
        '
        'txtPayerName
        '
        Me.txtPayerName.DataField = ""
        Me.txtPayerName.DistinctField = ""
        Me.txtPayerName.Height = 0.2!
        Me.txtPayerName.Left = 0.246!
        Me.txtPayerName.Name = "txtPayerName"
        Me.txtPayerName.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold"
        Me.txtPayerName.SummaryGroup = ""
        Me.txtPayerName.Text = Nothing
        Me.txtPayerName.Top = 1.3!
        Me.txtPayerName.Width = 3.771!
        '
        'txtPayerAddress
        '
        Me.txtPayerAddress.DataField = ""
        Me.txtPayerAddress.DistinctField = ""
        Me.txtPayerAddress.Height = 0.42!
        Me.txtPayerAddress.Left = 0.246!
        Me.txtPayerAddress.Name = "txtPayerAddress"
        Me.txtPayerAddress.Style = "color: Black; font-family: Arial; font-size: 8pt; font-weight: bold"
        Me.txtPayerAddress.SummaryGroup = ""
        Me.txtPayerAddress.Text = Nothing
        Me.txtPayerAddress.Top = 1.76!
        Me.txtPayerAddress.Width = 3.771!
        '
        'txtPayerCity
        '
        Me.txtPayerCity.DataField = ""
        Me.txtPayerCity.DistinctField = ""
        Me.txtPayerCity.Height = 0.2!
        Me.txtPayerCity.Left = 0.246!
        Me.txtPayerCity.Name = "txtPayerCity"
        Me.txtPayerCity.Style = "color: Black; font-family: Arial; font-size: 8pt; font-weight: bold; vertical-align: middle"
        Me.txtPayerCity.SummaryGroup = ""
        Me.txtPayerCity.Text = Nothing
        Me.txtPayerCity.Top = 2.26!
        Me.txtPayerCity.Width = 3.771!
        '
        'txtContactName
        '
        Me.txtContactName.DataField = ""
        Me.txtContactName.DistinctField = ""
        Me.txtContactName.Height = 0.2!
        Me.txtContactName.Left = 0.1!
        Me.txtContactName.Name = "txtContactName"
        Me.txtContactName.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-align: top"
        Me.txtContactName.SummaryGroup = ""
        Me.txtContactName.Text = Nothing
        Me.txtContactName.Top = 2.58!
        Me.txtContactName.Width = 2.6!
        '
        'TextBox7
        '
        Me.TextBox7.Height = 0.2!
        Me.TextBox7.Left = 3.0!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 2.58!
        Me.TextBox7.Width = 1.8!
        '
        'TextBox8
        '
        Me.TextBox8.Height = 0.2!
        Me.TextBox8.Left = 0.1!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-align: top"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 2.92!
        Me.TextBox8.Width = 2.6!
        '
        'TextBox9
        '
        Me.TextBox9.Height = 0.2!
        Me.TextBox9.Left = 3.0!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 2.92!
        Me.TextBox9.Width = 1.8!
        '
        'TextBox10
        '
        Me.TextBox10.Height = 0.2!
        Me.TextBox10.Left = 0.1!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-align: middle"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 3.26!
        Me.TextBox10.Width = 1.2!
        '
        'TextBox11
        '
        Me.TextBox11.Height = 0.2!
        Me.TextBox11.Left = 1.4!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-align: middle"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 3.26!
        Me.TextBox11.Width = 1.2!
        '
        'txtRecipientCount
        '
        Me.txtRecipientCount.DataField = ""
        Me.txtRecipientCount.DistinctField = ""
        Me.txtRecipientCount.Height = 0.2!
        Me.txtRecipientCount.Left = 3.0!
        Me.txtRecipientCount.Name = "txtRecipientCount"
        Me.txtRecipientCount.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.txtRecipientCount.SummaryGroup = ""
        Me.txtRecipientCount.Text = Nothing
        Me.txtRecipientCount.Top = 3.26!
        Me.txtRecipientCount.Width = 0.8!
        '
        'TextBox13
        '
        Me.TextBox13.Height = 0.2!
        Me.TextBox13.Left = 4.1!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-align: middle"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 3.26!
        Me.TextBox13.Width = 1.0!
        '
        'txtRecipientTotal
        '
        Me.txtRecipientTotal.DataField = ""
        Me.txtRecipientTotal.DistinctField = ""
        Me.txtRecipientTotal.Height = 0.2!
        Me.txtRecipientTotal.Left = 5.894!
        Me.txtRecipientTotal.Name = "txtRecipientTotal"
        Me.txtRecipientTotal.OutputFormat = "0.00"
        Me.txtRecipientTotal.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align: left; vertical-align: middle"
        Me.txtRecipientTotal.SummaryGroup = ""
        Me.txtRecipientTotal.Text = Nothing
        Me.txtRecipientTotal.Top = 3.26!
        Me.txtRecipientTotal.Width = 1.412!
        '
        'txt1099MiscCheck
        '
        Me.txt1099MiscCheck.DataField = ""
        Me.txt1099MiscCheck.DistinctField = ""
        Me.txt1099MiscCheck.Height = 0.2!
        Me.txt1099MiscCheck.Left = 0.91!
        Me.txt1099MiscCheck.Name = "txt1099MiscCheck"
        Me.txt1099MiscCheck.Style = "color: Black; font-family: Arial; font-weight: bold; text-align: center; vertical-align: middle"
        Me.txt1099MiscCheck.SummaryGroup = ""
        Me.txt1099MiscCheck.Text = "X"
        Me.txt1099MiscCheck.Top = 4.59!
        Me.txt1099MiscCheck.Visible = False
        Me.txt1099MiscCheck.Width = 0.25!
        '
        'txt1099IntCheck
        '
        Me.txt1099IntCheck.DataField = ""
        Me.txt1099IntCheck.DistinctField = ""
        Me.txt1099IntCheck.Height = 0.2!
        Me.txt1099IntCheck.Left = 6.5!
        Me.txt1099IntCheck.Name = "txt1099IntCheck"
        Me.txt1099IntCheck.Style = "color: Black; font-family: Arial; font-size: 10pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 0"
        Me.txt1099IntCheck.SummaryGroup = ""
        Me.txt1099IntCheck.Text = "X"
        Me.txt1099IntCheck.Top = 4.0!
        Me.txt1099IntCheck.Visible = False
        Me.txt1099IntCheck.Width = 0.25!
        '
        'txt1099NECCheck
        '
        Me.txt1099NECCheck.DataField = ""
        Me.txt1099NECCheck.DistinctField = ""
        Me.txt1099NECCheck.Height = 0.2!
        Me.txt1099NECCheck.Left = 1.35!
        Me.txt1099NECCheck.Name = "txt1099NECCheck"
        Me.txt1099NECCheck.Style = "color: Black; font-family: Arial; font-size: 10pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 0"
        Me.txt1099NECCheck.SummaryGroup = ""
        Me.txt1099NECCheck.Text = "X"
        Me.txt1099NECCheck.Top = 4.59!
        Me.txt1099NECCheck.Visible = False
        Me.txt1099NECCheck.Width = 0.25!
        '
        'PageHeader
        '
        Me.PageHeader.CanGrow = False
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.Visible = False
        '
        'PageFooter
        '
        Me.PageFooter.CanGrow = False
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.Visible = False
        '
        'rpt1096
        '
        Me.PageSettings.Margins.Bottom = 0!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.489583!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPayerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPayerAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPayerCity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipientCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipientTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt1099MiscCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt1099IntCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt1099NECCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents txtPayerName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPayerAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPayerCity As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRecipientCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRecipientTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txt1099MiscCheck As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txt1099IntCheck As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txt1099NECCheck As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
