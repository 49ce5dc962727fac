Namespace Modules.Reports.SourceFiles
Partial Class rptSpecSheetSub
    Inherits GrapeCity.ActiveReports.SectionReport

    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Protected CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents Version1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblSpecDescription As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSpecSheetSub))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Version1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSpecDescription = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Version1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSpecDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.CFSubReport, Me.txtDescription, Me.Version1, Me.lblSpecDescription, Me.Label1, Me.Label2})
        Me.Detail.Height = 0.8319445!
        Me.Detail.Name = "Detail"
        Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
        '
        'Field1
        '
        Me.Field1.DataField = "Subject"
        Me.Field1.Height = 0.167!
        Me.Field1.Left = 0.771!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-size: 8pt; font-weight: bold"
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0.0!
        Me.Field1.Width = 4.396!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.1770834!
        Me.CFSubReport.Left = 0.0!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 0.562!
        Me.CFSubReport.Width = 7.4375!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.167!
        Me.txtDescription.Left = 0.771!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "font-size: 8pt; font-weight: bold"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.395!
        Me.txtDescription.Width = 3.505!
        '
        'Version1
        '
        Me.Version1.CanShrink = True
        Me.Version1.DataField = "Version"
        Me.Version1.Height = 0.167!
        Me.Version1.Left = 0.771!
        Me.Version1.Name = "Version"
        Me.Version1.Style = "font-size: 8pt; font-weight: bold"
        Me.Version1.Text = Nothing
        Me.Version1.Top = 0.194!
        Me.Version1.Width = 0.724!
        '
        'lblSpecDescription
        '
        Me.lblSpecDescription.Height = 0.167!
        Me.lblSpecDescription.HyperLink = Nothing
        Me.lblSpecDescription.Left = 0.0!
        Me.lblSpecDescription.Name = "lblSpecDescription"
        Me.lblSpecDescription.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
        Me.lblSpecDescription.Text = "Description:"
        Me.lblSpecDescription.Top = 0.395!
        Me.lblSpecDescription.Width = 0.775!
        '
        'Label1
        '
        Me.Label1.Height = 0.167!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
        Me.Label1.Text = "Version:"
        Me.Label1.Top = 0.194!
        Me.Label1.Width = 0.775!
        '
        'Label2
        '
        Me.Label2.Height = 0.167!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.0!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
        Me.Label2.Text = "Subject:"
        Me.Label2.Top = 0.0!
        Me.Label2.Width = 0.775!
        '
        'rptSpecSheetSub
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.458333!
        Me.Sections.Add(Me.Detail)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
                    "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" &
                    "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
                    "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Version1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSpecDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
