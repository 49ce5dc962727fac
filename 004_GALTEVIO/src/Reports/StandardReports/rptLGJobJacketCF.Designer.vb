Option Strict Off
Option Explicit On

Namespace Reports.StandardReports
	Partial Public Class rptLGJobJacketCF
		Inherits GrapeCity.ActiveReports.SectionReport

        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

        Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox

        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptLGJobJacketCF))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.Field2, Me.rtfFieldValue})
            Me.Detail.Height = 0.223333!
            Me.Detail.Name = "Detail"
            '
            'Field1
            '
            Me.Field1.DataField = "Caption"
            Me.Field1.Height = 0.19!
            Me.Field1.Left = 0.0!
            Me.Field1.Name = "Field1"
            Me.Field1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; ddo-char-se" &
    "t: 1"
            Me.Field1.Text = Nothing
            Me.Field1.Top = 0.0!
            Me.Field1.Width = 2.002!
            '
            'Field2
            '
            Me.Field2.DataField = "FieldValue"
            Me.Field2.Height = 0.19!
            Me.Field2.Left = 2.002!
            Me.Field2.Name = "Field2"
            Me.Field2.Style = "color: Black; font-family: Arial; font-size: 9pt; ddo-char-set: 1"
            Me.Field2.Text = Nothing
            Me.Field2.Top = 0.0!
            Me.Field2.Width = 5.378!
            '
            'rtfFieldValue
            '
            Me.rtfFieldValue.AutoReplaceFields = True
            Me.rtfFieldValue.DataField = "FieldValue"
            Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
            Me.rtfFieldValue.Height = 0.1900001!
            Me.rtfFieldValue.Left = 2.002!
            Me.rtfFieldValue.Name = "rtfFieldValue"
            Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
            Me.rtfFieldValue.Top = 0.0!
            Me.rtfFieldValue.Visible = False
            Me.rtfFieldValue.Width = 5.378!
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
            'rptLGJobJacketCF
            '
            Me.MasterReport = False
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.468417!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weig" &
            "ht: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font" &
            "-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit" &
            "", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weig" &
            "ht: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

	End Class
End Namespace
