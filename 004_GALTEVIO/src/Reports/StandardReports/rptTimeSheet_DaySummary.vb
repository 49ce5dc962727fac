' Lays out a narrow subreport: one row per record, a work date beside its total hours, under a
' bordered Date/Hours header band. The constructor builds the sections and controls, then loads
' per-language text for the two detail boxes. At report start the shared layout routine runs, and
' each row's date text is rewritten before printing. The page header, page footer and group footer
' have zero height, so only the header band and rows take space.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Data
Imports GALTEVIO.Reports.Framework

Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports

''' <summary>
''' Subreport of two columns, date and hours; its print width of 1.5625 in equals 0.9375 + 0.59375,
''' so resizing a column means changing the report width too.
''' </summary>
Public Class rptTimeSheet_DaySummary : Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtWorkDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to TotalHours; the ActualCost text is only its design-time placeholder.
    ''' </summary>
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Public Sub New()
        MyBase.New
        ' The language table names controls that exist only once InitializeComponent has run.
        Me.InitializeComponent
        ' Keys are control names, so renaming a control means renaming its entry here.
        loadLanguage("{'txtWorkDate':{'FR':'TravailDate','stringKey':34826,'text':'WorkDate','ES':'WorkDate','DE':'WorkDate'},'Field11':{'FR':'ActualCost (en)','stringKey':34827,'text':'ActualCost','ES':'ActualCost','DE':'ActualCost'}}")
    End Sub
    
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeSheet_DaySummary))
        Dim ods As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtWorkDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtWorkDate, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtWorkDate, Me.Field11})
        Me.Detail.Height = 0.1875!
        Me.Detail.KeepTogether = true
        Me.Detail.Name = "Detail"
        '
        'txtWorkDate
        '
        Me.txtWorkDate.DataField = "WorkDate"
        Me.txtWorkDate.Height = 0.1875!
        Me.txtWorkDate.Left = 0!
        Me.txtWorkDate.Name = "txtWorkDate"
        Me.txtWorkDate.OutputFormat = resources.GetString("txtWorkDate.OutputFormat")
        Me.txtWorkDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtWorkDate.Tag = "detail"
        Me.txtWorkDate.Text = "WorkDate"
        Me.txtWorkDate.Top = 0!
        Me.txtWorkDate.Width = 0.9375!
        '
        'Field11
        '
        Me.Field11.DataField = "TotalHours"
        Me.Field11.Height = 0.1875!
        Me.Field11.Left = 0.9375!
        Me.Field11.Name = "Field11"
        Me.Field11.OutputFormat = resources.GetString("Field11.OutputFormat")
        Me.Field11.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field11.Tag = "detail"
        Me.Field11.Text = "ActualCost"
        Me.Field11.Top = 0!
        Me.Field11.Width = 0.59375!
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
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label5, Me.Label10})
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'Label5
        '
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Height = 0.15625!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti"& _ 
            "cal-align: middle; ddo-char-set: 1"
        Me.Label5.Text = "Date"
        Me.Label5.Top = 0!
        Me.Label5.Width = 0.9375!
        '
        'Label10
        '
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Height = 0.15625!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.9375!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti"& _ 
            "cal-align: middle; ddo-char-set: 1"
        Me.Label10.Text = "Hours"
        Me.Label10.Top = 0!
        Me.Label10.Width = 0.59375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptTimeSheet_DaySummary
        '
        Me.MasterReport = false
        ods.ConnectionString = ""
        ods.SQL = ""
        Me.DataSource = ods
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 1.5625!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size"& _ 
                ": 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f"& _ 
                "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size"& _ 
                ": 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtWorkDate, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

    End Sub

    Private Sub rptTimeSheet_DaySummary_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        setLayout( Me,  "",  1,  "",  1, Nothing, "")
    End Sub

    ''' <summary>
    ''' Runs for each detail row after binding, so txtWorkDate.Value holds that row's WorkDate,
    ''' while Field11 keeps its designer OutputFormat.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' Replaces the bound text with the date formatted for the current culture, overriding the
        ' designer OutputFormat.
        txtWorkDate.Text = m.FormatDate(txtWorkDate.Value, culture, 0)
    End Sub
End Class
End Namespace
