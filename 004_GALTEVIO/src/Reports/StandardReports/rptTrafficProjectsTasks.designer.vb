#Region "Namespaces"
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
#End Region

Namespace Reports.StandardReports
Public Partial Class rptTrafficProjectsTasks
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
#Region "Designer"
        Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
        Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public txtProjectLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTrafficProjectsTasks))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProject, Me.Line1})
            Me.Detail.Height = 0.1875!
            Me.Detail.Name = "Detail"
            '
            'txtProject
            '
            Me.txtProject.DataField = "ProjectNumber"
            Me.txtProject.Height = 0.15625!
            Me.txtProject.Left = 0.01041667!
            Me.txtProject.Name = "txtProject"
            Me.txtProject.Style = "font-size: 6pt; text-align: left; vertical-align: middle; white-space: inherit; d" &
    "do-char-set: 0"
            Me.txtProject.Text = Nothing
            Me.txtProject.Top = 0.01041663!
            Me.txtProject.Width = 2.177917!
            '
            'Line1
            '
            Me.Line1.Height = 0.0!
            Me.Line1.Left = 0.0!
            Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line1.LineWeight = 1.0!
            Me.Line1.Name = "Line1"
            Me.Line1.Top = 0.1875!
            Me.Line1.Width = 9.916667!
            Me.Line1.X1 = 0.0!
            Me.Line1.X2 = 9.916667!
            Me.Line1.Y1 = 0.1875!
            Me.Line1.Y2 = 0.1875!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.Label6, Me.txtConditions, Me.txtProjectLabel, Me.Line2})
            Me.PageHeader.Height = 0.8125!
            Me.PageHeader.Name = "PageHeader"
            '
            'txtCompanyName
            '
            Me.txtCompanyName.Height = 0.2!
            Me.txtCompanyName.Left = 0.0!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 2.980232E-08!
            Me.txtCompanyName.Width = 9.864583!
            '
            'Label6
            '
            Me.Label6.Height = 0.21875!
            Me.Label6.HyperLink = Nothing
            Me.Label6.Left = 0.0!
            Me.Label6.Name = "Label6"
            Me.Label6.Style = "font-size: 12pt; font-weight: bold"
            Me.Label6.Text = "Project Status - Task Summary"
            Me.Label6.Top = 0.2916667!
            Me.Label6.Width = 3.635417!
            '
            'txtConditions
            '
            Me.txtConditions.CanShrink = True
            Me.txtConditions.Height = 0.125!
            Me.txtConditions.Left = 3.8125!
            Me.txtConditions.Name = "txtConditions"
            Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtConditions.Text = Nothing
            Me.txtConditions.Top = 0.2916667!
            Me.txtConditions.Width = 6.052083!
            '
            'txtProjectLabel
            '
            Me.txtProjectLabel.Height = 0.15625!
            Me.txtProjectLabel.Left = 0.007498979!
            Me.txtProjectLabel.Name = "txtProjectLabel"
            Me.txtProjectLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtProjectLabel.Text = "Project"
            Me.txtProjectLabel.Top = 0.6562499!
            Me.txtProjectLabel.Width = 2.146667!
            '
            'Line2
            '
            Me.Line2.Height = 0.0005000234!
            Me.Line2.Left = 2.384186E-07!
            Me.Line2.LineWeight = 2.0!
            Me.Line2.Name = "Line2"
            Me.Line2.Top = 0.8125!
            Me.Line2.Width = 9.9375!
            Me.Line2.X1 = 2.384186E-07!
            Me.Line2.X2 = 9.9375!
            Me.Line2.Y1 = 0.8125!
            Me.Line2.Y2 = 0.813!
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
            Me.PageFooter.Height = 0.2291667!
            Me.PageFooter.Name = "PageFooter"
            '
            'txtPageNumber
            '
            Me.txtPageNumber.Height = 0.125!
            Me.txtPageNumber.Left = 2.96875!
            Me.txtPageNumber.Name = "txtPageNumber"
            Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageNumber.Text = "#"
            Me.txtPageNumber.Top = 0.0625!
            Me.txtPageNumber.Width = 0.40625!
            '
            'txtPageCount
            '
            Me.txtPageCount.Height = 0.125!
            Me.txtPageCount.Left = 3.6875!
            Me.txtPageCount.Name = "txtPageCount"
            Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageCount.Text = "m"
            Me.txtPageCount.Top = 0.0625!
            Me.txtPageCount.Width = 0.9375!
            '
            'Label18
            '
            Me.Label18.Height = 0.125!
            Me.Label18.HyperLink = Nothing
            Me.Label18.Left = 2.5625!
            Me.Label18.Name = "Label18"
            Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.Label18.Text = "Page:"
            Me.Label18.Top = 0.0625!
            Me.Label18.Width = 0.375!
            '
            'Label19
            '
            Me.Label19.Height = 0.125!
            Me.Label19.HyperLink = Nothing
            Me.Label19.Left = 3.4375!
            Me.Label19.Name = "Label19"
            Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.Label19.Text = "Of"
            Me.Label19.Top = 0.0625!
            Me.Label19.Width = 0.1875!
            '
            'txtDatePrinted
            '
            Me.txtDatePrinted.Height = 0.125!
            Me.txtDatePrinted.Left = 7.75!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.04166667!
            Me.txtDatePrinted.Width = 2.1875!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
            Me.GroupHeader1.Height = 0.15625!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'txtHeader1
            '
            Me.txtHeader1.Height = 0.15625!
            Me.txtHeader1.Left = 0.0!
            Me.txtHeader1.Name = "txtHeader1"
            Me.txtHeader1.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: left;" &
    " vertical-align: middle; ddo-char-set: 1"
            Me.txtHeader1.Text = Nothing
            Me.txtHeader1.Top = 0.0!
            Me.txtHeader1.Width = 9.979167!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Height = 0.0!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'rptTrafficProjectsTasks
            '
            Me.MasterReport = False
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 9.958333!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region

End Class
End Namespace
