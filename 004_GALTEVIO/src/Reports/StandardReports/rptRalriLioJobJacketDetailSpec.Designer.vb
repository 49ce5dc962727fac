Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Partial Class rptRalriLioJobJacketDetailSpec
	Inherits GrapeCity.ActiveReports.SectionReport

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptRalriLioJobJacketDetailSpec))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.SpecDetailSub = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.SpecDetailSub})
        Me.Detail.Height = 0.08333325!
        Me.Detail.Name = "Detail"
        '
        'SpecDetailSub
        '
        Me.SpecDetailSub.CloseBorder = False
        Me.SpecDetailSub.Height = 0.083!
        Me.SpecDetailSub.Left = 0.0!
        Me.SpecDetailSub.Name = "SpecDetailSub"
        Me.SpecDetailSub.Report = Nothing
        Me.SpecDetailSub.ReportName = ""
        Me.SpecDetailSub.Top = 0.0!
        Me.SpecDetailSub.Width = 3.678!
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
        'rptRalriLioJobJacketDetailSpec
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 3.708333!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
                    "ld; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weigh" &
                    "t: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
                    "ld; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents SpecDetailSub As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

End Class
End Namespace
