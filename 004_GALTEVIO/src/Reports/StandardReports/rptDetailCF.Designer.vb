Option Strict Off
Option Explicit On
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.ComponentModel
Imports System.Drawing

Namespace Reports.StandardReports
Partial Class rptDetailCF
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Public WithEvents txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Public WithEvents txtFieldValue As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim ds As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptDetailCF))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCaption, Me.txtFieldValue, Me.rtfFieldValue})
        Me.Detail.Height = 0.2163335!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtCaption
        '
        Me.txtCaption.DataField = "Caption"
        Me.txtCaption.Height = 0.1875!
        Me.txtCaption.Left = 0.0!
        Me.txtCaption.Name = "txtCaption"
        Me.txtCaption.Style = "font-size: 8pt"
        Me.txtCaption.Text = Localize("|34085|Caption|")
        Me.txtCaption.Top = 0.0!
        Me.txtCaption.Width = 1.5!
        '
        'txtFieldValue
        '
        Me.txtFieldValue.DataField = "FieldValue"
        Me.txtFieldValue.Height = 0.1875!
        Me.txtFieldValue.Left = 1.5!
        Me.txtFieldValue.Name = "txtFieldValue"
        Me.txtFieldValue.Style = "font-size: 8pt"
        Me.txtFieldValue.Text = Localize("|34084|FieldValue|")
        Me.txtFieldValue.Top = 0.0!
        Me.txtFieldValue.Width = 3.96875!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rtfFieldValue
        '
        Me.rtfFieldValue.AutoReplaceFields = True
        Me.rtfFieldValue.DataField = "FieldValue"
        Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtfFieldValue.Height = 0.187!
        Me.rtfFieldValue.Left = 1.5!
        Me.rtfFieldValue.Name = "rtfFieldValue"
        Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
        Me.rtfFieldValue.Top = 0.0!
        Me.rtfFieldValue.Visible = False
        Me.rtfFieldValue.Width = 3.969!
        '
        'rptDetailCF
        '
        Me.MasterReport = False
        ds.ConnectionString = ""
        ds.SQL = ""
        Me.DataSource = ds
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 5.56275!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class

End Namespace
