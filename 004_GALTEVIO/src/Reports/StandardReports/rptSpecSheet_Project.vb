' Builds a spec sheet report whose rows are grouped by SpecSheetKey: the group header shows
' client, project and dates, and each detail row shows a subject, a plain-text description and an
' optional custom-field subreport. ReportStart runs first and sets the logo, layout and header
' labels from the public flags, so callers must set those flags and ClientLabel before the report
' runs. For each row, FetchData records the CustomFieldKey and may force page breaks, and then the
' format handlers render the row. The format handlers share msSubjectTitle to put the current
' subject into the base report's ctlTitleLabel, using the page header when specPageBreak is on and
' the group header when it is off.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports System.Drawing.Printing

Namespace Reports.StandardReports
Public Class rptSpecSheet_Project
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Report Designer generated code "


    ''' <summary>
    ''' Only ClientLabel writes this; ReportStart copies it into lblClientName, replacing the
    ''' designer text "Client" even when it was never set.
    ''' </summary>
    Private msClientLabel As String
    ''' <summary>
    ''' Written by the Detail, GroupHeader1 and ReportStart handlers and read when a title is shown,
    ''' so it holds whichever subject was read most recently.
    ''' </summary>
    Private msSubjectTitle As String
    ''' <summary>
    ''' FetchData overwrites this for every row, so a value set by a caller does not survive past
    ''' the first fetch.
    ''' </summary>
    Public iCustomFieldKey As Integer = 0

    Public OpportunityView As Boolean = False
    Public CampaignView As Boolean = False
    Public ShowProjDates As Boolean = True
    Public glCompanyLogo As String = ""
    ''' <summary>
    ''' True selects the compact side-by-side layout for the custom-field subreport in
    ''' Detail_Format.
    ''' </summary>
    Public printFormat As Boolean = False
    ''' <summary>
    ''' Controls three things: page breaks before details, whether Field1 shows, and whether the
    ''' page header or the group header sets the title.
    ''' </summary>
    Public specPageBreak As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtEndDate':{},'txtDescription':{},'txtStartDate':{},'Field1':{},'txtProjectName':{},'txtClientName':{}}")
    End Sub

    ''' <summary>
    ''' The property is write-only; the value takes effect only if it is set before ReportStart
    ''' runs.
    ''' </summary>
    Public WriteOnly Property ClientLabel As String
        Set(value As String)
            msClientLabel = value
        End Set
    End Property


#End Region
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Public txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Has no report at design time; Detail_Format attaches a new rptFormDetailCF for each row that
    ''' has a custom-field key.
    ''' </summary>
    Protected CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' Groups rows by SpecSheetKey, and the header repeats on every page of the group.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSpecSheet_Project))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblClientName = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.CFSubReport, Me.txtDescription})
        Me.Detail.Height = 0.46875!
        Me.Detail.Name = "Detail"
        '
        'Field1
        '
        Me.Field1.DataField = "Subject"
        Me.Field1.Height = 0.15625!
        Me.Field1.Left = 0!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-size: 8pt; font-weight: bold"
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0!
        Me.Field1.Width = 7.3125!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.125!
        Me.CFSubReport.Left = 0!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 0.3125!
        Me.CFSubReport.Width = 7.4375!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.109375!
        Me.txtDescription.Left = 0!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "font-size: 8pt"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.1822917!
        Me.txtDescription.Width = 7.296875!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Height = 0.02083333!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtClientName, Me.lblClientName, Me.txtProjectName, Me.Label3, Me.txtStartDate, Me.Label4, Me.txtEndDate, Me.Label5})
        Me.GroupHeader1.DataField = "SpecSheetKey"
        Me.GroupHeader1.Height = 0.8131946!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtClientName
        '
        Me.txtClientName.Height = 0.1875!
        Me.txtClientName.Left = 0.8125!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "font-size: 8pt"
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 0.03050008!
        Me.txtClientName.Width = 6.46875!
        '
        'lblClientName
        '
        Me.lblClientName.Height = 0.1875!
        Me.lblClientName.HyperLink = Nothing
        Me.lblClientName.Left = 0!
        Me.lblClientName.Name = "lblClientName"
        Me.lblClientName.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.lblClientName.Text = "Client"
        Me.lblClientName.Top = 0.03050008!
        Me.lblClientName.Width = 0.78125!
        '
        'txtProjectName
        '
        Me.txtProjectName.Height = 0.1875!
        Me.txtProjectName.Left = 0.8125!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "font-size: 8pt"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.2180001!
        Me.txtProjectName.Width = 6.46875!
        '
        'Label3
        '
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.Label3.Text = "Project:"
        Me.Label3.Top = 0.2180001!
        Me.Label3.Width = 0.78125!
        '
        'txtStartDate
        '
        Me.txtStartDate.DataField = "StartDate"
        Me.txtStartDate.Height = 0.1875!
        Me.txtStartDate.Left = 0.796875!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.OutputFormat = resources.GetString("txtStartDate.OutputFormat")
        Me.txtStartDate.Style = "font-size: 8pt"
        Me.txtStartDate.Text = Nothing
        Me.txtStartDate.Top = 0.4055001!
        Me.txtStartDate.Width = 1.125!
        '
        'Label4
        '
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.Label4.Text = "Start Date:"
        Me.Label4.Top = 0.4055001!
        Me.Label4.Width = 0.78125!
        '
        'txtEndDate
        '
        Me.txtEndDate.DataField = "CompleteDate"
        Me.txtEndDate.Height = 0.1875!
        Me.txtEndDate.Left = 0.8020833!
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.OutputFormat = resources.GetString("txtEndDate.OutputFormat")
        Me.txtEndDate.Style = "font-size: 8pt"
        Me.txtEndDate.Text = Nothing
        Me.txtEndDate.Top = 0.5930001!
        Me.txtEndDate.Width = 1.125!
        '
        'Label5
        '
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.Label5.Text = "Due Date:"
        Me.Label5.Top = 0.5930001!
        Me.Label5.Width = 0.78125!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptSpecSheet_Project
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
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" & _
                    "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" & _
                    "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub


    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        Dim sDescVal As String

        ' Both branches take the subject for the title. With page breaks the subject shows as the
        ' page title, so Field1 is hidden to avoid printing it twice.
        If specPageBreak Then
            msSubjectTitle = OverrideBlank(Me.Fields("Subject").Value)
            Me.Field1.Visible = False
        Else
            msSubjectTitle = OverrideBlank(Me.Fields("Subject").Value)
            Me.Field1.Visible = True
        End If

        ' The "" default means a missing description reaches StripHTML as an empty string.
        sDescVal = OverrideBlank(Me.Fields("Description").Value, "")

        ' Descriptions may hold HTML, and only plain text is printed.
        Me.txtDescription.Text = StripHTML(sDescVal, False, False)

        ' A new DAL and a new subreport instance are created for every detail row, so each row
        ' that has a key runs its own query.
        Dim oData As New DAL

        Dim oCFDV As DataView
        Dim rpt As New rptFormDetailCF
        ' The subreport is attached only when FetchData has read a positive CustomFieldKey. The
        ' query itself takes the key from the current row's field, not from iCustomFieldKey.
        If iCustomFieldKey > 0 Then
            ' @PrintMode is always passed as 1 here.
            oData.AddParameter("@ObjectFieldSetKey", Me.Fields("CustomFieldKey").Value, 0, 0)
            oData.AddParameter("@PrintMode", 1, 0, 0)
            oCFDV = oData.ExecuteDataView("spCF_GetFieldData")
            rpt.DataSource = oCFDV
            Me.CFSubReport.Report = rpt
            Me.CFSubReport.Visible = True
            ' Compact layout: caption and value sit side by side on one 0.188 in row, with the
            ' value starting at 1.5 in. The other branch stacks them: a full-width caption, then
            ' the value 0.156 in lower, in a 0.371 in row.
            If Me.printFormat Then
                rpt.Detail.Height = 0.188
                rpt.txtCaption.ForeColor = Drawing.Color.Black
                rpt.txtCaption.Top = 0
                rpt.txtCaption.Width = 1.5
                rpt.txtFieldValue.Top = 0
                rpt.txtFieldValue.Left = 1.5
            Else
                rpt.Detail.Height = 0.371
                rpt.txtCaption.ForeColor = Drawing.Color.DimGray
                rpt.txtCaption.Top = 0
                rpt.txtCaption.Width = 7
                rpt.txtCaption.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                rpt.txtFieldValue.ForeColor = Drawing.Color.Black
                rpt.txtFieldValue.Top = 0.156
                rpt.txtFieldValue.Left = 0
            End If

        Else
            ' Rows whose key is 0, null or missing show no subreport. The control stays hidden
            ' until a later row with a key makes it visible again.
            Me.CFSubReport.Visible = False

        End If


    End Sub

    ''' <summary>
    ''' Runs once, before any row is formatted. The title read here is replaced later by the group
    ''' header or detail handlers.
    ''' </summary>
    Private Sub rptSpecSheet_Project_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The base report's logo is replaced only when a logo path is given.
        If glCompanyLogo.Length > 0 Then
            reportLogo = glCompanyLogo
        End If
        msSubjectTitle = OverrideBlank(Me.Fields("Subject").Value)
        setLayout(Me, "Spec Sheet", 1, "", 1, Nothing, "")

        ' CampaignView wins when both flags are true. When neither is true, the designer text
        ' "Project:" stays.
        If CampaignView = True Then
            Me.Label3.Text = "Campaign"
        Else
            If OpportunityView = True Then
                Me.Label3.Text = "Opportunity"
            End If
        End If
        Me.lblClientName.Text = msClientLabel

        ' The colon is added only when the row has a non-blank FieldSetName.
        If OverrideBlank(Me.Fields("FieldSetName").Value) <> "" Then
            Me.lblClientName.Text = Me.lblClientName.Text & ":"
        End If

        ' Both the visibility and the height are cleared for the two date labels and their values.
        If Not ShowProjDates Then
            Me.Label4.Visible = False
            Me.Label4.Height = 0
            Me.Label5.Visible = False
            Me.Label5.Height = 0
            Me.txtStartDate.Visible = False
            Me.txtStartDate.Height = 0
            Me.txtEndDate.Visible = False
            Me.txtEndDate.Height = 0
        End If

    End Sub

    ''' <summary>
    ''' Runs for each row before that row's format events, which makes it the place where
    ''' iCustomFieldKey is kept in step with the row.
    ''' </summary>
    Private Sub rptSpecSheet_Project_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData

        ' The key is reset to 0 first so that a null key cannot inherit the previous row's value.
        ' For example, a row with key 12 followed by a row with DBNull gives 12 and then 0, so the
        ' second row hides the subreport.
        iCustomFieldKey = 0
        If Not Me.Fields("CustomFieldKey").Value Is Nothing AndAlso Not IsDBNull(Me.Fields("CustomFieldKey").Value) Then
            iCustomFieldKey = CInt(Me.Fields("CustomFieldKey").Value)
        End If

        ' With page breaks on, each item starts on a new page. Once set, this stays in effect for
        ' every later row.
        If Me.specPageBreak Then
            Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
        End If


    End Sub

    ''' <summary>
    ''' ctlTitleLabel comes from the base report. Without page breaks, this handler leaves it alone.
    ''' </summary>
    Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format
        ' With page breaks, every page header shows the title of its item.
        If Me.specPageBreak Then
            ctlTitleLabel.Value = msSubjectTitle
        End If
    End Sub

    ''' <summary>
    ''' Because the header repeats on every page of a group, the title is set again on each
    ''' continued page.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

        ' Without page breaks, the title is set only where a new SpecSheetKey group starts.
        If Not specPageBreak Then
            msSubjectTitle = OverrideBlank(Me.Fields("Subject").Value)
            ctlTitleLabel.Value = msSubjectTitle
        End If
    End Sub
End Class
End Namespace
