' Prints a scoreboard of project sections, each row showing an item label, a number and optional
' net and gross labor amounts. Rows are grouped by SectionLabel. For each group,
' GroupHeader1_Format uses the row's SectionOrder to choose headings, number formats and which
' totals show, and GroupFooter1 prints that group's subtotals. ReportStart runs first and moves
' the numeric columns according to showLaborNet and showLaborGross; the detail and total boxes
' then copy the label positions. Callers set the public fields before the run, and when
' includeProjectDetails is 1 the report footer appends a detail subreport fed from
' projectDetailData.
Namespace Reports.StandardReports
Public Class rptProjectSummaryScoreboard
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' A value of 0 hides the column. Only 1 triggers the alternate layouts in ReportStart.
    ''' </summary>
    Public showLaborNet As Integer
    ''' <summary>
    ''' Follows the same rule as showLaborNet. Both flags default to 0, so unless a caller sets
    ''' them, both labor columns are hidden and Hours moves into the Gross slot.
    ''' </summary>
    Public showLaborGross As Integer
    ''' <summary>
    ''' This is used as the item heading for both client sections. Callers may replace it before the
    ''' report runs.
    ''' </summary>
    Public clientLabel As String = localize("|36050|Client|")
    ''' <summary>
    ''' Defaults to 1, so the detail subreport is appended unless a caller changes this value before
    ''' the run.
    ''' </summary>
    Public includeProjectDetails As Short = 1
    ''' <summary>
    ''' Becomes the DataSource of the detail subreport in ReportFooter_Format. This report's own
    ''' rows never read it.
    ''' </summary>
    Public projectDetailData As DataView
    ''' <summary>
    ''' Passed unchanged to the detail report's groupBy field.
    ''' </summary>
    Public detailGroupBy As Short = 0

    ''' <summary>
    ''' These must equal the SectionOrder values in the data. The data must also keep each
    ''' SectionLabel contiguous, since GroupHeader1 breaks and resets its subtotals whenever the
    ''' label changes.
    ''' </summary>
    Private orderRequests As Integer = 1
    Private orderProjectSummary As Integer = 2
    Private orderCompletedProjects As Integer = 3
    Private orderHoursByProjectType As Integer = 4
    Private orderHoursByClient As Integer = 5
    Private orderHoursByDivision As Integer = 6
    Private orderBillingByClient As Integer = 7

    Friend WithEvents lblItem As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents lblActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents lblLaborNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim WithEvents subProjectDetail As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents lblLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtLaborNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Breaks on SectionLabel. Its header shows the label through TextBox1 plus the column
    ''' headings, and its Format handler restyles each section.
    ''' </summary>
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Holds three SubTotal boxes summarised over GroupHeader1, so each total covers only the rows
    ''' of the current SectionLabel.
    ''' </summary>
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtActualHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtLaborNetTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtLaborGrossTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtItemLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        InitializeComponent()
        ' The table pairs control names and numbered string keys with their texts per language. It
        ' is applied after InitializeComponent has created the named controls.
        loadLanguage("{'txtLaborNetTotal':{},'lblLaborNet':{'FR':'Filet de travail','stringKey':34639,'text':'Labor Net','ES':'Red Laboral','DE':'Arbeitsnetz'},'S_36052':{'text':'Number','DE':'Anzahl','stringKey':36052,'ES':'Número','FR':'Nombre'},'S_36053':{'text':'Description','DE':'Beschreibung','stringKey':36053,'ES':'Descripción','FR':'Description'},'txtActualHoursTotal':{},'S_36051':{'text':'Project Summary Scoreboard','DE':'Projektübersichtsanzeiger','stringKey':36051,'ES':'Marcador de resumen del proyecto','FR':'Tableau de bord du résumé du projet'},'S_36056':{'text':'Amount','DE':'Menge','stringKey':36056,'ES':'Cantidad','FR':'Montant'},'txtLaborGrossTotal':{},'S_36054':{'text':'Project Type','DE':'Projekttyp','stringKey':36054,'ES':'Tipo de proyecto','FR':'Type de projet'},'lblActualHours':{'FR':'Heures','stringKey':34641,'text':'Hours','ES':'Horas','DE':'Stunden'},'txtLaborGross':{},'lblLaborGross':{'FR':'Travail brut','stringKey':34642,'text':'Labor Gross','ES':'Labor Gross','DE':'Labor Gross'},'S_34641':{'stringKey':34641,'text':'Hours'},'S_36050':{'text':'Client','DE':'Kunde','stringKey':36050,'ES':'Cliente','FR':'Client'},'TextBox1':{},'txtLaborNet':{},'txtActualHours':{},'txtItemLabel':{},'S_36055':{'text':'Division','DE':'Aufteilung','stringKey':36055,'ES':'División','FR':'Division'},'lblItem':{'FR':'Article','stringKey':34640,'text':'Item','ES':'Artículo','DE':'Artikel'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectSummaryScoreboard))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtItemLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.subProjectDetail = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblItem = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblLaborNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtActualHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborNetTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborGrossTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtItemLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborNetTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborGrossTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtActualHours, Me.txtLaborGross, Me.txtLaborNet, Me.txtItemLabel})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'txtActualHours
        '
        Me.txtActualHours.DataField = "ActualHours"
        Me.txtActualHours.Height = 0.1875!
        Me.txtActualHours.Left = 4.8125!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.0!
        Me.txtActualHours.Width = 0.875!
        '
        'txtLaborGross
        '
        Me.txtLaborGross.DataField = "LaborGross"
        Me.txtLaborGross.Height = 0.19!
        Me.txtLaborGross.Left = 6.5!
        Me.txtLaborGross.Name = "txtLaborGross"
        Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
        Me.txtLaborGross.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtLaborGross.Tag = "detail"
        Me.txtLaborGross.Text = Nothing
        Me.txtLaborGross.Top = 0.0!
        Me.txtLaborGross.Width = 0.875!
        '
        'txtLaborNet
        '
        Me.txtLaborNet.DataField = "LaborNet"
        Me.txtLaborNet.Height = 0.19!
        Me.txtLaborNet.Left = 5.6875!
        Me.txtLaborNet.Name = "txtLaborNet"
        Me.txtLaborNet.OutputFormat = resources.GetString("txtLaborNet.OutputFormat")
        Me.txtLaborNet.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtLaborNet.Tag = "detail"
        Me.txtLaborNet.Text = Nothing
        Me.txtLaborNet.Top = 0.0!
        Me.txtLaborNet.Width = 0.8125!
        '
        'txtItemLabel
        '
        Me.txtItemLabel.DataField = "ItemLabel"
        Me.txtItemLabel.Height = 0.1875!
        Me.txtItemLabel.Left = 0.25!
        Me.txtItemLabel.Name = "txtItemLabel"
        Me.txtItemLabel.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtItemLabel.Tag = "detail"
        Me.txtItemLabel.Text = Nothing
        Me.txtItemLabel.Top = 0.0!
        Me.txtItemLabel.Width = 4.6875!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.subProjectDetail})
        Me.ReportFooter.Height = 0.2083335!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'subProjectDetail
        '
        Me.subProjectDetail.CloseBorder = False
        Me.subProjectDetail.Height = 0.156!
        Me.subProjectDetail.Left = 0.0!
        Me.subProjectDetail.Name = "subProjectDetail"
        Me.subProjectDetail.Report = Nothing
        Me.subProjectDetail.ReportName = "rptProjectSummaryDetail"
        Me.subProjectDetail.Top = 0.0!
        Me.subProjectDetail.Width = 7.406!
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
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.lblItem, Me.lblActualHours, Me.lblLaborNet, Me.lblLaborGross})
        Me.GroupHeader1.DataField = "SectionLabel"
        Me.GroupHeader1.Height = 0.3854167!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "SectionLabel"
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 7.4!
        '
        'lblItem
        '
        Me.lblItem.Height = 0.1875!
        Me.lblItem.Left = 0.25!
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Style = "font-size: 8pt; font-weight: bold"
        Me.lblItem.Text = "Item"
        Me.lblItem.Top = 0.1875!
        Me.lblItem.Width = 4.6875!
        '
        'lblActualHours
        '
        Me.lblActualHours.Height = 0.19!
        Me.lblActualHours.Left = 4.9375!
        Me.lblActualHours.Name = "lblActualHours"
        Me.lblActualHours.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblActualHours.Text = "Hours"
        Me.lblActualHours.Top = 0.1875!
        Me.lblActualHours.Width = 0.82!
        '
        'lblLaborNet
        '
        Me.lblLaborNet.Height = 0.19!
        Me.lblLaborNet.Left = 5.7575!
        Me.lblLaborNet.Name = "lblLaborNet"
        Me.lblLaborNet.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblLaborNet.Text = "Labor Net"
        Me.lblLaborNet.Top = 0.1875!
        Me.lblLaborNet.Width = 0.82!
        '
        'lblLaborGross
        '
        Me.lblLaborGross.Height = 0.19!
        Me.lblLaborGross.Left = 6.5775!
        Me.lblLaborGross.Name = "lblLaborGross"
        Me.lblLaborGross.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblLaborGross.Text = "Labor Gross"
        Me.lblLaborGross.Top = 0.1875!
        Me.lblLaborGross.Width = 0.83!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtActualHoursTotal, Me.txtLaborNetTotal, Me.txtLaborGrossTotal})
        Me.GroupFooter1.Height = 0.2395833!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtActualHoursTotal
        '
        Me.txtActualHoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursTotal.DataField = "ActualHours"
        Me.txtActualHoursTotal.Height = 0.1875!
        Me.txtActualHoursTotal.Left = 4.8125!
        Me.txtActualHoursTotal.Name = "txtActualHoursTotal"
        Me.txtActualHoursTotal.OutputFormat = resources.GetString("txtActualHoursTotal.OutputFormat")
        Me.txtActualHoursTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtActualHoursTotal.SummaryGroup = "GroupHeader1"
        Me.txtActualHoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtActualHoursTotal.Tag = ""
        Me.txtActualHoursTotal.Text = Nothing
        Me.txtActualHoursTotal.Top = 0.0!
        Me.txtActualHoursTotal.Width = 0.875!
        '
        'txtLaborNetTotal
        '
        Me.txtLaborNetTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborNetTotal.DataField = "LaborNet"
        Me.txtLaborNetTotal.Height = 0.1875!
        Me.txtLaborNetTotal.Left = 5.6875!
        Me.txtLaborNetTotal.Name = "txtLaborNetTotal"
        Me.txtLaborNetTotal.OutputFormat = resources.GetString("txtLaborNetTotal.OutputFormat")
        Me.txtLaborNetTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtLaborNetTotal.SummaryGroup = "GroupHeader1"
        Me.txtLaborNetTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtLaborNetTotal.Tag = ""
        Me.txtLaborNetTotal.Text = Nothing
        Me.txtLaborNetTotal.Top = 0.0!
        Me.txtLaborNetTotal.Width = 0.8125!
        '
        'txtLaborGrossTotal
        '
        Me.txtLaborGrossTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborGrossTotal.DataField = "LaborGross"
        Me.txtLaborGrossTotal.Height = 0.19!
        Me.txtLaborGrossTotal.Left = 6.5!
        Me.txtLaborGrossTotal.Name = "txtLaborGrossTotal"
        Me.txtLaborGrossTotal.OutputFormat = resources.GetString("txtLaborGrossTotal.OutputFormat")
        Me.txtLaborGrossTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtLaborGrossTotal.SummaryGroup = "GroupHeader1"
        Me.txtLaborGrossTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtLaborGrossTotal.Tag = ""
        Me.txtLaborGrossTotal.Text = Nothing
        Me.txtLaborGrossTotal.Top = 0.0!
        Me.txtLaborGrossTotal.Width = 0.90625!
        '
        'rptProjectSummaryScoreboard
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.479167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                        "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
                        "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                        "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtItemLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborNetTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborGrossTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptProjectSummaryScoreboard_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Me.setLayout(Me, localize("|36051|Project Summary Scoreboard|"), 1, "", 1, Nothing, "")

        ' The shift only works for flag values of 0 and 1. With both columns shown, or any other
        ' value, the designer layout stays as it is. Hidden columns give their slot to the column
        ' on their left, so the visible numbers stay packed against the right edge.
        If showLaborNet = 0 And showLaborGross = 0 Then
            ' With both columns hidden, Hours moves from 4.9375 to the Gross slot at 6.5775 and
            ' ends at 7.3975, inside the 7.479 print width.
            lblActualHours.Left = lblLaborGross.Left
        ElseIf showLaborNet = 0 And showLaborGross = 1 Then
            ' With Net hidden and Gross shown, Hours takes the Net slot at 5.7575 beside Gross at
            ' 6.5775. The item width becomes 5.5075.
            lblActualHours.Left = lblLaborNet.Left
        ElseIf showLaborNet = 1 And showLaborGross = 0 Then
            ' Hours takes the Net slot and Net moves into the Gross slot. Hours must be set first,
            ' because the old Net position is read before Net moves.
            lblActualHours.Left = lblLaborNet.Left
            ' Gross is hidden later but keeps 6.5775, so Net now prints at the right edge and Item
            ' widens to 5.5075.
            lblLaborNet.Left = lblLaborGross.Left
        End If

        ' The item column widens to reach the hours column. With both labor columns hidden, the
        ' width is 6.5775 - 0.25 = 6.3275. With the default layout it is 4.9375 - 0.25 = 4.6875.
        lblItem.Width = lblActualHours.Left - lblItem.Left
        ' Detail and footer boxes copy the label positions. This must run after the shift above,
        ' or the values and subtotals would sit under the wrong heading.
        txtActualHours.Left = lblActualHours.Left
        ' With the default layout, the detail box moves from the designer's 4.8125 to 4.9375, and
        ' its width drops from 0.875 to 0.82.
        txtActualHours.Width = lblActualHours.Width

        txtActualHoursTotal.Left = lblActualHours.Left
        txtActualHoursTotal.Width = lblActualHours.Width

        ' Net and Gross boxes are repositioned even when their flag hides them. Visibility is
        ' settled later in GroupHeader1_Format.
        txtLaborNet.Left = lblLaborNet.Left
        txtLaborNet.Width = lblLaborNet.Width

        txtLaborNetTotal.Left = lblLaborNet.Left
        txtLaborNetTotal.Width = lblLaborNet.Width

        txtLaborGross.Left = lblLaborGross.Left
        txtLaborGross.Width = lblLaborGross.Width

        txtLaborGrossTotal.Left = lblLaborGross.Left
        txtLaborGrossTotal.Width = lblLaborGross.Width

    End Sub

    ''' <summary>
    ''' Runs at the start of each SectionLabel group, before that group's detail rows, so the
    ''' settings made here apply to the whole section and its footer.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        ' There is no Case Else. A null or unmatched order leaves whatever visibility and formats
        ' the previous section set, because these controls carry state from group to group.
        Dim sectionOrder As Integer = CInt(m.OverrideNull(Me.Fields.Item("SectionOrder").Value))

        Select Case sectionOrder
            ' Request and summary rows are single counts, so there is no subtotal footer.
            Case Me.orderRequests
                ' With the footer hidden, this section prints no subtotal boxes.
                Me.GroupFooter1.Visible = False

                ' Every section sets this format again, because the setting stays on the shared
                ' detail box into the next section.
                txtActualHours.OutputFormat = "#,##0"

                ' Count sections relabel the shared hours column as Number and the item column as
                ' Description.
                Me.lblActualHours.Text = localize("|36052|Number|")

                Me.lblItem.Text = localize("|36053|Description|")

                Me.lblLaborNet.Visible = False
                Me.lblLaborGross.Visible = False
            Case Me.orderProjectSummary
                Me.GroupFooter1.Visible = False

                txtActualHours.OutputFormat = "#,##0"

                Me.lblActualHours.Text = localize("|36052|Number|")

                Me.lblItem.Text = localize("|36053|Description|")

                Me.lblLaborNet.Visible = False
                Me.lblLaborGross.Visible = False

            ' Completed projects show a footer, but with only the count total. The net and gross
            ' headings stay hidden.
            Case Me.orderCompletedProjects
                Me.GroupFooter1.Visible = True
                txtActualHours.OutputFormat = "#,##0"
                ' The total box needs its own format because it is a separate control from the
                ' detail box.
                txtActualHoursTotal.OutputFormat = "#,##0"

                Me.lblActualHours.Text = localize("|36052|Number|")

                Me.lblItem.Text = localize("|36053|Description|")

                Me.lblLaborNet.Visible = False
                Me.lblLaborGross.Visible = False

                ' The footer's net and gross totals must be hidden here, because a previous hours
                ' section may have left them visible.
                Me.txtLaborNetTotal.Visible = False
                Me.txtLaborGrossTotal.Visible = False

            ' The three hours sections differ only in the item heading. Each shows all three
            ' totals, subject to the show flags checked below.
            Case Me.orderHoursByProjectType
                Me.GroupFooter1.Visible = True
                ' "n" shows hours and amounts with decimals. Counts above use "#,##0" with no
                ' decimals.
                txtActualHours.OutputFormat = "n"
                ' The "n" format gives the hours subtotal the same decimal display as its detail
                ' rows.
                txtActualHoursTotal.OutputFormat = "n"

                Me.lblActualHours.Text = localize("|34641|Hours|")

                Me.lblItem.Text = localize("|36054|Project Type|")

                Me.lblLaborNet.Visible = True
                Me.lblLaborGross.Visible = True

                Me.txtLaborNetTotal.Visible = True
                Me.txtLaborGrossTotal.Visible = True

            Case Me.orderHoursByClient
                Me.GroupFooter1.Visible = True
                txtActualHours.OutputFormat = "n"
                txtActualHoursTotal.OutputFormat = "n"

                Me.lblActualHours.Text = localize("|34641|Hours|")

                ' Uses the caller-replaceable clientLabel instead of a fixed localized text.
                Me.lblItem.Text = Me.clientLabel

                Me.lblLaborNet.Visible = True
                Me.lblLaborGross.Visible = True

                Me.txtLaborNetTotal.Visible = True
                Me.txtLaborGrossTotal.Visible = True

            Case Me.orderHoursByDivision
                Me.GroupFooter1.Visible = True
                txtActualHours.OutputFormat = "n"
                txtActualHoursTotal.OutputFormat = "n"

                Me.lblActualHours.Text = localize("|34641|Hours|")

                Me.lblItem.Text = localize("|36055|Division|")

                Me.lblLaborNet.Visible = True
                Me.lblLaborGross.Visible = True

                Me.txtLaborNetTotal.Visible = True
                Me.txtLaborGrossTotal.Visible = True

            ' Billing reuses the hours column for money, labelled Amount, and hides both labor
            ' headings and their totals.
            Case Me.orderBillingByClient
                Me.GroupFooter1.Visible = True
                txtActualHours.OutputFormat = "n"
                txtActualHoursTotal.OutputFormat = "n"

                Me.lblActualHours.Text = localize("|36056|Amount|")

                Me.lblItem.Text = Me.clientLabel

                Me.lblLaborNet.Visible = False
                Me.lblLaborGross.Visible = False

                Me.txtLaborNetTotal.Visible = False
                Me.txtLaborGrossTotal.Visible = False

        End Select

        ' These checks run after the Select Case, so a hidden column stays hidden even where a
        ' section has set it visible.
        If Me.showLaborNet = 0 Then
            ' The detail value boxes are hidden only here. No section changes their visibility, so
            ' with the flag at 1 they keep the designer setting.
            Me.lblLaborNet.Visible = False
            Me.txtLaborNetTotal.Visible = False
            Me.txtLaborNet.Visible = False
        End If

        If Me.showLaborGross = 0 Then
            Me.lblLaborGross.Visible = False
            ' Hiding the total box here overrides the True set by the hours sections above.
            Me.txtLaborGrossTotal.Visible = False
            Me.txtLaborGross.Visible = False
        End If
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

    End Sub

    ''' <summary>
    ''' ReportFooter prints once after the last section and is kept together, so the detail
    ''' subreport follows all scoreboard sections.
    ''' </summary>
    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' Only the value 1 attaches the detail report. Otherwise the subreport keeps no report and
        ' prints nothing.
        If Me.includeProjectDetails = 1 Then
            With Me.subProjectDetail
                ' A new detail instance is built on each footer format, so a reformat does not
                ' reuse a report that has already run.
                Dim rpt As New rptProjectSummaryScoreboardDetail
                ' The detail report reads projectDetailData, not this report's OLE DB source.
                rpt.DataSource = Me.projectDetailData
                ' The grouping choice passes through unchanged, and this report never inspects it.
                rpt.groupBy = Me.detailGroupBy

                .Report = rpt
                .Visible = True
            End With
        End If
    End Sub
End Class
End Namespace
