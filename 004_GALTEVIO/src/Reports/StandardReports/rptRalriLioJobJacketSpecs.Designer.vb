Option Strict Off
Option Explicit On

Namespace Reports.StandardReports
Partial Public Class rptRalriLioJobJacketSpecs
    Inherits GrapeCity.ActiveReports.SectionReport
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptRalriLioJobJacketSpecs))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.Field2, Me.rtfFieldValue})
        Me.Detail.Height = 0.0645836!
        Me.Detail.Name = "Detail"
        '
        'Field1
        '
        Me.Field1.CanShrink = True
        Me.Field1.DataField = "Caption"
        Me.Field1.Height = 0.06200001!
        Me.Field1.Left = 0!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-size: 8pt; font-weight: normal; ddo-char-set: 1"
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0!
        Me.Field1.Width = 1.479!
        '
        'Field2
        '
        Me.Field2.CanShrink = True
        Me.Field2.DataField = "FieldValue"
        Me.Field2.Height = 0.06200001!
        Me.Field2.Left = 1.479!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 7pt; ddo-char-set: 1"
        Me.Field2.Text = Nothing
        Me.Field2.Top = 0!
        Me.Field2.Width = 2.148!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.08333327!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.CanShrink = True
        Me.txtHeader1.Height = 0.07300001!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "color: Black; font-size: 9pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 3.646!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1})
        Me.GroupFooter1.Height = 0.03124997!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Line1
        '
        Me.Line1.Height = 0!
        Me.Line1.Left = 0.01!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0!
        Me.Line1.Width = 3.636!
        Me.Line1.X1 = 0.01!
        Me.Line1.X2 = 3.646!
        Me.Line1.Y1 = 0!
        Me.Line1.Y2 = 0!
        '
        'rtfFieldValue
        '
        Me.rtfFieldValue.AutoReplaceFields = True
        Me.rtfFieldValue.DataField = "FieldValue"
        Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtfFieldValue.Height = 0.06199998!
        Me.rtfFieldValue.Left = 1.464!
        Me.rtfFieldValue.Name = "rtfFieldValue"
        Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
        Me.rtfFieldValue.Top = 0!
        Me.rtfFieldValue.Visible = False
        Me.rtfFieldValue.Width = 2.163!
        '
        'rptRalriLioJobJacketSpecs
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 3.718751!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" &
            ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
