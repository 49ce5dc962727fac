' Builds a business development report from up to three caller-supplied DataViews, shown as child
' reports in the four subreport slots of one Detail band. The caller sets the views, the show
' flags and marketingListInfo before the run. At ReportStart each section whose flag is 1 gets a
' fresh child report bound to its view; otherwise its slot is hidden. Activities are split by
' WeekType into two side-by-side columns. Detail uses NewPage.After, so a page break follows the
' band.
Namespace Reports.StandardReports
    Public Class rptCMBusinessDevelopment
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' A view must be set before the report starts whenever its flag is 1.
        ''' </summary>
        Public dvLevelTrend As DataView
        Public dvOpportunities As DataView
        Public dvActivities As DataView

        ''' <summary>
        ''' Only the value 1 shows a section; any other value, including the default 0, hides its
        ''' subreport.
        ''' </summary>
        Public showLevelTrend As Integer
        Public showOpportunities As Integer
        Public showActivities As Integer

        ''' <summary>
        ''' Passed only to the level-trend child report; other sections never read it.
        ''' </summary>
        Public marketingListInfo As String = ""

#Region " Windows Form Designer generated code "

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            loadLanguage("{'txtPageNumber':{'FR':'#','stringKey':33986,'text':'#','ES':'#','DE':'#'},'S_35853':{'text':'This Week','DE':'Diese Woche','stringKey':35853,'ES':'Esta semana','FR':'Cette semaine'},'txtPageCount':{'FR':'M','stringKey':33987,'text':'m','ES':'M','DE':'M'},'S_35852':{'text':'Business Development Report','DE':'Bericht zur Geschäftsentwicklung','stringKey':35852,'ES':'Informe de Desarrollo de Negocios','FR':'Rapport sur le développement des affaires'},'txtDatePrinted':{}}")

        End Sub

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents srLevels As GrapeCity.ActiveReports.SectionReportModel.SubReport
        ''' <summary>
        ''' Slots are stacked top to bottom at 0.0625, 0.25 and 0.4375 inches, each 0.125 high, and
        ''' the band's CanShrink is true.
        ''' </summary>
        Friend WithEvents srOpportunities As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Friend WithEvents srNextActivities As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Friend WithEvents srLastActivities As GrapeCity.ActiveReports.SectionReportModel.SubReport
#End Region

        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCMBusinessDevelopment))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.srLevels = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.srOpportunities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.srLastActivities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.srNextActivities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = true
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srLevels, Me.srOpportunities, Me.srLastActivities, Me.srNextActivities})
            Me.Detail.Height = 0.6354167!
            Me.Detail.Name = "Detail"
            Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            '
            'srLevels
            '
            Me.srLevels.Border.BottomColor = System.Drawing.Color.Black
            Me.srLevels.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLevels.Border.LeftColor = System.Drawing.Color.Black
            Me.srLevels.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLevels.Border.RightColor = System.Drawing.Color.Black
            Me.srLevels.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLevels.Border.TopColor = System.Drawing.Color.Black
            Me.srLevels.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLevels.CloseBorder = false
            Me.srLevels.Height = 0.125!
            Me.srLevels.Left = 0!
            Me.srLevels.Name = "srLevels"
            Me.srLevels.Report = Nothing
            Me.srLevels.ReportName = "srLevels"
            Me.srLevels.Top = 0.0625!
            Me.srLevels.Width = 12!
            '
            'srOpportunities
            '
            Me.srOpportunities.Border.BottomColor = System.Drawing.Color.Black
            Me.srOpportunities.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srOpportunities.Border.LeftColor = System.Drawing.Color.Black
            Me.srOpportunities.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srOpportunities.Border.RightColor = System.Drawing.Color.Black
            Me.srOpportunities.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srOpportunities.Border.TopColor = System.Drawing.Color.Black
            Me.srOpportunities.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srOpportunities.CloseBorder = false
            Me.srOpportunities.Height = 0.125!
            Me.srOpportunities.Left = 0!
            Me.srOpportunities.Name = "srOpportunities"
            Me.srOpportunities.Report = Nothing
            Me.srOpportunities.ReportName = "srOpportunities"
            Me.srOpportunities.Top = 0.25!
            Me.srOpportunities.Width = 12!
            '
            'srLastActivities
            '
            Me.srLastActivities.Border.BottomColor = System.Drawing.Color.Black
            Me.srLastActivities.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLastActivities.Border.LeftColor = System.Drawing.Color.Black
            Me.srLastActivities.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLastActivities.Border.RightColor = System.Drawing.Color.Black
            Me.srLastActivities.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLastActivities.Border.TopColor = System.Drawing.Color.Black
            Me.srLastActivities.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srLastActivities.CloseBorder = false
            Me.srLastActivities.Height = 0.125!
            Me.srLastActivities.Left = 0!
            Me.srLastActivities.Name = "srLastActivities"
            Me.srLastActivities.Report = Nothing
            Me.srLastActivities.ReportName = "srLastActivities"
            Me.srLastActivities.Top = 0.4375!
            Me.srLastActivities.Width = 5.8175!
            '
            'srNextActivities
            '
            Me.srNextActivities.Border.BottomColor = System.Drawing.Color.Black
            Me.srNextActivities.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srNextActivities.Border.LeftColor = System.Drawing.Color.Black
            Me.srNextActivities.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srNextActivities.Border.RightColor = System.Drawing.Color.Black
            Me.srNextActivities.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srNextActivities.Border.TopColor = System.Drawing.Color.Black
            Me.srNextActivities.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.srNextActivities.CloseBorder = false
            Me.srNextActivities.Height = 0.125!
            Me.srNextActivities.Left = 6.1875!
            Me.srNextActivities.Name = "srNextActivities"
            Me.srNextActivities.Report = Nothing
            Me.srNextActivities.ReportName = "srNextActivities"
            Me.srNextActivities.Top = 0.4375!
            Me.srNextActivities.Width = 5.8175!
            '
            'PageHeader
            '
            Me.PageHeader.CanShrink = true
            Me.PageHeader.Height = 0.07291666!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
            Me.PageFooter.Height = 0.2388889!
            Me.PageFooter.Name = "PageFooter"
            '
            'txtPageNumber
            '
            Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Height = 0.125!
            Me.txtPageNumber.Left = 2.625!
            Me.txtPageNumber.Name = "txtPageNumber"
            Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageNumber.Text = "#"
            Me.txtPageNumber.Top = 0.0625!
            Me.txtPageNumber.Visible = false
            Me.txtPageNumber.Width = 0.40625!
            '
            'txtPageCount
            '
            Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Height = 0.125!
            Me.txtPageCount.Left = 3.34375!
            Me.txtPageCount.Name = "txtPageCount"
            Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageCount.Text = "m"
            Me.txtPageCount.Top = 0.0625!
            Me.txtPageCount.Visible = false
            Me.txtPageCount.Width = 0.9375!
            '
            'Label18
            '
            Me.Label18.Border.BottomColor = System.Drawing.Color.Black
            Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.LeftColor = System.Drawing.Color.Black
            Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.RightColor = System.Drawing.Color.Black
            Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.TopColor = System.Drawing.Color.Black
            Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Height = 0.125!
            Me.Label18.HyperLink = Nothing
            Me.Label18.Left = 2.21875!
            Me.Label18.Name = "Label18"
            Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Label18.Text = "Page:"
            Me.Label18.Top = 0.0625!
            Me.Label18.Visible = false
            Me.Label18.Width = 0.375!
            '
            'Label19
            '
            Me.Label19.Border.BottomColor = System.Drawing.Color.Black
            Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.LeftColor = System.Drawing.Color.Black
            Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.RightColor = System.Drawing.Color.Black
            Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.TopColor = System.Drawing.Color.Black
            Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Height = 0.125!
            Me.Label19.HyperLink = Nothing
            Me.Label19.Left = 3.09375!
            Me.Label19.Name = "Label19"
            Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Label19.Text = "Of"
            Me.Label19.Top = 0.0625!
            Me.Label19.Visible = false
            Me.Label19.Width = 0.1875!
            '
            'txtDatePrinted
            '
            Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Height = 0.125!
            Me.txtDatePrinted.Left = 8.6875!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.0625!
            Me.txtDatePrinted.Width = 2.1875!
            '
            'rptCMBusinessDevelopment
            '
            Me.MasterReport = false
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            Me.DataSource = OleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.PaperHeight = 11!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 12!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.ShowParameterUI = false
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
                        "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: " &
                        "bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
                        "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub


        Private Sub rptCMBusinessDevelopment_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
            ' The title comes from localize with key 35852, which matches an entry in the table
            ' given to loadLanguage in the constructor.
            setLayout(Me, localize("|35852|Business Development Report|"), 1, "", 1, Nothing, "")

            If (showLevelTrend = 1) Then
                Dim rpt As New rptCMBusinessDevelopmentLevels()
                rpt.DataSource = dvLevelTrend
                rpt.marketingListInfo = marketingListInfo
                srLevels.Report = rpt
            Else
                ' The slot's Report stays Nothing, as set in InitializeComponent.
                srLevels.Visible = False
            End If

            If (showOpportunities = 1) Then
                Dim rpt As New rptCMBusinessDevelopmentOpps()
                ' This changes the sort of the caller's view, and it fails if the Level or
                ' CompanyName column is missing.
                dvOpportunities.Sort = "Level, CompanyName"
                rpt.DataSource = dvOpportunities
                srOpportunities.Report = rpt
            Else
                srOpportunities.Visible = False
            End If

            If (showActivities = 1) Then
                Dim rpt As New rptCMBusinessDevelopmentActivities()
                ' Both views are built over the underlying table, so they ignore any RowFilter or
                ' Sort already set on dvActivities, and filtering them leaves dvActivities
                ' unchanged.
                Dim dvLast As New DataView(dvActivities.Table)
                ' The two activity slots share Top 0.4375 and width 5.8175; the right one starts
                ' at 6.1875, leaving a 0.37 inch gap between the columns.
                Dim dvNext As New DataView(dvActivities.Table)

                ' These literals must match the WeekType values in the data exactly; a row with
                ' any other value appears in neither column.
                dvLast.RowFilter = "WeekType='Last Week'"
                dvNext.RowFilter = "WeekType='This Week'"

                rpt.DataSource = dvLast
                srLastActivities.Report = rpt

                ' The first instance already belongs to srLastActivities, so this second instance
                ' is a separate report for the right-hand column.
                rpt = New rptCMBusinessDevelopmentActivities()
                rpt.DataSource = dvNext
                ' Only the right-hand copy's week label is replaced, using key 35853, so the left
                ' copy keeps the label text from its own design.
                rpt.lblWeek.Text = localize("|35853|This Week|")
                ' The title is blanked on the right-hand copy so it prints only once, above the
                ' last-week column.
                rpt.lblTitle.Text = ""
                srNextActivities.Report = rpt
            Else
                ' Both columns hide together, since one flag controls them.
                srLastActivities.Visible = False
                srNextActivities.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Fields assigned in InitializeComponent, which is called from the constructor before any
        ''' event handler runs.
        ''' </summary>
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' Its design-time Text is Nothing, and being Public lets code outside the class set it.
        ''' </summary>
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    End Class
End Namespace
