' Lays out and fills a landscape budget grid with one detail row per account, a yearly figure, and
' twelve monthly amounts. InitializeComponent builds three sections: a header of bold column
' titles, a detail band bound to the AccountName, Year and Month1 to Month12 fields, and a footer
' holding txtDatePrinted. ReportStart runs once before any row and rewrites the twelve header
' titles so they begin at FirstMonth. It also saves the designed account-name width. Detail_Format
' then runs for each row, using that saved width to indent the name and choosing between a bold
' summary layout and a regular layout.
#Region "Imports statements"
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Excel
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing.Printing
#End Region

Namespace Reports.StandardReports
    ''' <summary>
    ''' This is a landscape budget report with one row per GL account, showing a yearly figure and
    ''' twelve monthly amounts that start at FirstMonth.
    ''' </summary>
    Public Class rptFinancialBudget
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase


#Region "Variable declarations"
        Public BudgetName As String
        ''' <summary>
        ''' Read only in ReportStart, so it must be set before the report runs. Changing it
        ''' afterwards does not relabel the headings.
        ''' </summary>
        Public FirstMonth As Int16
        Private f As New GALTEVIO.Framework.Functions
        ''' <summary>
        ''' Holds zero until ReportStart assigns it. Detail_Format subtracts the indent from this
        ''' value rather than from the control's current width.
        ''' </summary>
        Private accountNameWidth As Single
#End Region

        ''' <summary>
        ''' Builds the controls first, then hands loadLanguage a string whose keys name this
        ''' report's controls and the title text key 35890, along with that title in several
        ''' languages.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Text key 35890 here must match the key in the localize call in ReportStart.
            loadLanguage("{'txtMon9':{},'txtMon8':{},'txtMon11':{},'S_35890':{'text':'Financial Budget Report','DE':'Finanzhaushaltsbericht','stringKey':35890,'ES':'Informe del presupuesto financiero','FR':'Rapport sur le budget financier'},'txtYear':{},'txtDatePrinted':{},'txtMon10':{},'txtMon5':{},'txtMon4':{},'txtMon7':{},'txtMon6':{},'txtMon1':{},'txtMon3':{},'txtMon2':{},'txtMon12':{}}")
        End Sub

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptFinancialBudget))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtYear = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtMon12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.lblMonth12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblMonth2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtYear, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMon12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName, Me.txtYear, Me.txtMon1, Me.txtMon2, Me.txtMon3, Me.txtMon4, Me.txtMon5, Me.txtMon6, Me.txtMon7, Me.txtMon8, Me.txtMon9, Me.txtMon10, Me.txtMon11, Me.txtMon12, Me.Line})
            Me.Detail.Height = 0.21875!
            Me.Detail.Name = "Detail"
            '
            'txtAccountName
            '
            Me.txtAccountName.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAccountName.Border.LeftColor = System.Drawing.Color.Black
            Me.txtAccountName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAccountName.Border.RightColor = System.Drawing.Color.Black
            Me.txtAccountName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAccountName.Border.TopColor = System.Drawing.Color.Black
            Me.txtAccountName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAccountName.DataField = "AccountName"
            Me.txtAccountName.Height = 0.2!
            Me.txtAccountName.HyperLink = Nothing
            Me.txtAccountName.Left = 0.08333334!
            Me.txtAccountName.Name = "txtAccountName"
            Me.txtAccountName.Style = "font-weight: normal; font-size: 7pt; "
            Me.txtAccountName.Tag = "detail"
            Me.txtAccountName.Text = ""
            Me.txtAccountName.Top = 0.0!
            Me.txtAccountName.Width = 2.4375!
            '
            'txtYear
            '
            Me.txtYear.Border.BottomColor = System.Drawing.Color.Black
            Me.txtYear.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtYear.Border.LeftColor = System.Drawing.Color.Black
            Me.txtYear.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtYear.Border.RightColor = System.Drawing.Color.Black
            Me.txtYear.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtYear.Border.TopColor = System.Drawing.Color.Black
            Me.txtYear.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtYear.DataField = "Year"
            Me.txtYear.Height = 0.2!
            Me.txtYear.Left = 2.625!
            Me.txtYear.Name = "txtYear"
            Me.txtYear.OutputFormat = resources.GetString("txtYear.OutputFormat")
            Me.txtYear.Style = "font-size: 7pt; "
            Me.txtYear.Tag = "detail"
            Me.txtYear.Text = Nothing
            Me.txtYear.Top = 0.0!
            Me.txtYear.Width = 0.5625!
            '
            'txtMon1
            '
            Me.txtMon1.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon1.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon1.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon1.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon1.DataField = "Month1"
            Me.txtMon1.Height = 0.2!
            Me.txtMon1.Left = 3.1875!
            Me.txtMon1.Name = "txtMon1"
            Me.txtMon1.OutputFormat = resources.GetString("txtMon1.OutputFormat")
            Me.txtMon1.Style = "font-size: 7pt; "
            Me.txtMon1.Tag = "detail"
            Me.txtMon1.Text = Nothing
            Me.txtMon1.Top = 0.0!
            Me.txtMon1.Width = 0.5625!
            '
            'txtMon2
            '
            Me.txtMon2.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon2.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon2.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon2.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon2.DataField = "Month2"
            Me.txtMon2.Height = 0.2!
            Me.txtMon2.Left = 3.75!
            Me.txtMon2.Name = "txtMon2"
            Me.txtMon2.OutputFormat = resources.GetString("txtMon2.OutputFormat")
            Me.txtMon2.Style = "font-size: 7pt; "
            Me.txtMon2.Tag = "detail"
            Me.txtMon2.Text = Nothing
            Me.txtMon2.Top = 0.0!
            Me.txtMon2.Width = 0.5625!
            '
            'txtMon3
            '
            Me.txtMon3.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon3.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon3.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon3.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon3.DataField = "Month3"
            Me.txtMon3.Height = 0.2!
            Me.txtMon3.Left = 4.3125!
            Me.txtMon3.Name = "txtMon3"
            Me.txtMon3.OutputFormat = resources.GetString("txtMon3.OutputFormat")
            Me.txtMon3.Style = "font-size: 7pt; "
            Me.txtMon3.Tag = "detail"
            Me.txtMon3.Text = Nothing
            Me.txtMon3.Top = 0.0!
            Me.txtMon3.Width = 0.5625!
            '
            'txtMon4
            '
            Me.txtMon4.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon4.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon4.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon4.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon4.DataField = "Month4"
            Me.txtMon4.Height = 0.2!
            Me.txtMon4.Left = 4.875!
            Me.txtMon4.Name = "txtMon4"
            Me.txtMon4.OutputFormat = resources.GetString("txtMon4.OutputFormat")
            Me.txtMon4.Style = "font-size: 7pt; "
            Me.txtMon4.Tag = "detail"
            Me.txtMon4.Text = Nothing
            Me.txtMon4.Top = 0.0!
            Me.txtMon4.Width = 0.5625!
            '
            'txtMon5
            '
            Me.txtMon5.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon5.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon5.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon5.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon5.DataField = "Month5"
            Me.txtMon5.Height = 0.2!
            Me.txtMon5.Left = 5.4375!
            Me.txtMon5.Name = "txtMon5"
            Me.txtMon5.OutputFormat = resources.GetString("txtMon5.OutputFormat")
            Me.txtMon5.Style = "font-size: 7pt; "
            Me.txtMon5.Tag = "detail"
            Me.txtMon5.Text = Nothing
            Me.txtMon5.Top = 0.0!
            Me.txtMon5.Width = 0.5625!
            '
            'txtMon6
            '
            Me.txtMon6.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon6.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon6.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon6.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon6.DataField = "Month6"
            Me.txtMon6.Height = 0.2!
            Me.txtMon6.Left = 6.0!
            Me.txtMon6.Name = "txtMon6"
            Me.txtMon6.OutputFormat = resources.GetString("txtMon6.OutputFormat")
            Me.txtMon6.Style = "font-size: 7pt; "
            Me.txtMon6.Tag = "detail"
            Me.txtMon6.Text = Nothing
            Me.txtMon6.Top = 0.0!
            Me.txtMon6.Width = 0.5625!
            '
            'txtMon7
            '
            Me.txtMon7.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon7.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon7.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon7.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon7.DataField = "Month7"
            Me.txtMon7.Height = 0.2!
            Me.txtMon7.Left = 6.5625!
            Me.txtMon7.Name = "txtMon7"
            Me.txtMon7.OutputFormat = resources.GetString("txtMon7.OutputFormat")
            Me.txtMon7.Style = "font-size: 7pt; "
            Me.txtMon7.Tag = "detail"
            Me.txtMon7.Text = Nothing
            Me.txtMon7.Top = 0.0!
            Me.txtMon7.Width = 0.5625!
            '
            'txtMon8
            '
            Me.txtMon8.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon8.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon8.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon8.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon8.DataField = "Month8"
            Me.txtMon8.Height = 0.2!
            Me.txtMon8.Left = 7.125!
            Me.txtMon8.Name = "txtMon8"
            Me.txtMon8.OutputFormat = resources.GetString("txtMon8.OutputFormat")
            Me.txtMon8.Style = "font-size: 7pt; "
            Me.txtMon8.Tag = "detail"
            Me.txtMon8.Text = Nothing
            Me.txtMon8.Top = 0.0!
            Me.txtMon8.Width = 0.5625!
            '
            'txtMon9
            '
            Me.txtMon9.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon9.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon9.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon9.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon9.DataField = "Month9"
            Me.txtMon9.Height = 0.2!
            Me.txtMon9.Left = 7.6875!
            Me.txtMon9.Name = "txtMon9"
            Me.txtMon9.OutputFormat = resources.GetString("txtMon9.OutputFormat")
            Me.txtMon9.Style = "font-size: 7pt; "
            Me.txtMon9.Tag = "detail"
            Me.txtMon9.Text = Nothing
            Me.txtMon9.Top = 0.0!
            Me.txtMon9.Width = 0.5625!
            '
            'txtMon10
            '
            Me.txtMon10.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon10.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon10.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon10.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon10.DataField = "Month10"
            Me.txtMon10.Height = 0.2!
            Me.txtMon10.Left = 8.25!
            Me.txtMon10.Name = "txtMon10"
            Me.txtMon10.OutputFormat = resources.GetString("txtMon10.OutputFormat")
            Me.txtMon10.Style = "font-size: 7pt; "
            Me.txtMon10.Tag = "detail"
            Me.txtMon10.Text = Nothing
            Me.txtMon10.Top = 0.0!
            Me.txtMon10.Width = 0.5625!
            '
            'txtMon11
            '
            Me.txtMon11.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon11.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon11.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon11.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon11.DataField = "Month11"
            Me.txtMon11.Height = 0.2!
            Me.txtMon11.Left = 8.8125!
            Me.txtMon11.Name = "txtMon11"
            Me.txtMon11.OutputFormat = resources.GetString("txtMon11.OutputFormat")
            Me.txtMon11.Style = "font-size: 7pt; "
            Me.txtMon11.Tag = "detail"
            Me.txtMon11.Text = Nothing
            Me.txtMon11.Top = 0.0!
            Me.txtMon11.Width = 0.5625!
            '
            'txtMon12
            '
            Me.txtMon12.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMon12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon12.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMon12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon12.Border.RightColor = System.Drawing.Color.Black
            Me.txtMon12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon12.Border.TopColor = System.Drawing.Color.Black
            Me.txtMon12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMon12.DataField = "Month12"
            Me.txtMon12.Height = 0.2!
            Me.txtMon12.Left = 9.375!
            Me.txtMon12.Name = "txtMon12"
            Me.txtMon12.OutputFormat = resources.GetString("txtMon12.OutputFormat")
            Me.txtMon12.Style = "font-size: 7pt; "
            Me.txtMon12.Tag = "detail"
            Me.txtMon12.Text = Nothing
            Me.txtMon12.Top = 0.0!
            Me.txtMon12.Width = 0.5625!
            '
            'Line
            '
            Me.Line.Border.BottomColor = System.Drawing.Color.Black
            Me.Line.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.LeftColor = System.Drawing.Color.Black
            Me.Line.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.RightColor = System.Drawing.Color.Black
            Me.Line.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.TopColor = System.Drawing.Color.Black
            Me.Line.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Height = 0.0!
            Me.Line.Left = 0.0!
            Me.Line.LineColor = System.Drawing.Color.FromArgb(CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(169, Byte), Integer))
            Me.Line.LineWeight = 1.0!
            Me.Line.Name = "Line"
            Me.Line.Top = 0.25!
            Me.Line.Width = 10.0!
            Me.Line.X1 = 0.0!
            Me.Line.X2 = 10.0!
            Me.Line.Y1 = 0.25!
            Me.Line.Y2 = 0.25!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblMonth12, Me.lblMonth11, Me.lblMonth10, Me.lblMonth9, Me.lblMonth8, Me.lblMonth7, Me.lblMonth6, Me.lblMonth5, Me.lblMonth4, Me.lblMonth3, Me.Label10, Me.lblMonth1, Me.lblMonth2, Me.Label15})
            Me.PageHeader.Height = 0.2291667!
            Me.PageHeader.Name = "PageHeader"
            '
            'lblMonth12
            '
            Me.lblMonth12.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth12.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth12.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth12.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth12.Height = 0.2!
            Me.lblMonth12.HyperLink = Nothing
            Me.lblMonth12.Left = 9.375!
            Me.lblMonth12.Name = "lblMonth12"
            Me.lblMonth12.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth12.Tag = "heading"
            Me.lblMonth12.Text = "December"
            Me.lblMonth12.Top = 0.01041667!
            Me.lblMonth12.Width = 0.5625!
            '
            'lblMonth11
            '
            Me.lblMonth11.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth11.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth11.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth11.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth11.Height = 0.2!
            Me.lblMonth11.HyperLink = Nothing
            Me.lblMonth11.Left = 8.8125!
            Me.lblMonth11.Name = "lblMonth11"
            Me.lblMonth11.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth11.Tag = "heading"
            Me.lblMonth11.Text = "November"
            Me.lblMonth11.Top = 0.01041667!
            Me.lblMonth11.Width = 0.5625!
            '
            'lblMonth10
            '
            Me.lblMonth10.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth10.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth10.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth10.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth10.Height = 0.2!
            Me.lblMonth10.HyperLink = Nothing
            Me.lblMonth10.Left = 8.25!
            Me.lblMonth10.Name = "lblMonth10"
            Me.lblMonth10.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth10.Tag = "heading"
            Me.lblMonth10.Text = "October"
            Me.lblMonth10.Top = 0.01041667!
            Me.lblMonth10.Width = 0.5625!
            '
            'lblMonth9
            '
            Me.lblMonth9.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth9.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth9.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth9.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth9.Height = 0.2!
            Me.lblMonth9.HyperLink = Nothing
            Me.lblMonth9.Left = 7.6875!
            Me.lblMonth9.Name = "lblMonth9"
            Me.lblMonth9.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth9.Tag = "heading"
            Me.lblMonth9.Text = "September"
            Me.lblMonth9.Top = 0.01041667!
            Me.lblMonth9.Width = 0.5625!
            '
            'lblMonth8
            '
            Me.lblMonth8.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth8.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth8.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth8.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth8.Height = 0.2!
            Me.lblMonth8.HyperLink = Nothing
            Me.lblMonth8.Left = 7.125!
            Me.lblMonth8.Name = "lblMonth8"
            Me.lblMonth8.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth8.Tag = "heading"
            Me.lblMonth8.Text = "August"
            Me.lblMonth8.Top = 0.01041667!
            Me.lblMonth8.Width = 0.5625!
            '
            'lblMonth7
            '
            Me.lblMonth7.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth7.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth7.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth7.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth7.Height = 0.2!
            Me.lblMonth7.HyperLink = Nothing
            Me.lblMonth7.Left = 6.5625!
            Me.lblMonth7.Name = "lblMonth7"
            Me.lblMonth7.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth7.Tag = "heading"
            Me.lblMonth7.Text = "July"
            Me.lblMonth7.Top = 0.01041667!
            Me.lblMonth7.Width = 0.5625!
            '
            'lblMonth6
            '
            Me.lblMonth6.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth6.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth6.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth6.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth6.Height = 0.2!
            Me.lblMonth6.HyperLink = Nothing
            Me.lblMonth6.Left = 6.0!
            Me.lblMonth6.Name = "lblMonth6"
            Me.lblMonth6.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth6.Tag = "heading"
            Me.lblMonth6.Text = "June"
            Me.lblMonth6.Top = 0.01041667!
            Me.lblMonth6.Width = 0.5625!
            '
            'lblMonth5
            '
            Me.lblMonth5.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth5.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth5.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth5.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth5.Height = 0.2!
            Me.lblMonth5.HyperLink = Nothing
            Me.lblMonth5.Left = 5.4375!
            Me.lblMonth5.Name = "lblMonth5"
            Me.lblMonth5.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth5.Tag = "heading"
            Me.lblMonth5.Text = "May"
            Me.lblMonth5.Top = 0.01041667!
            Me.lblMonth5.Width = 0.5625!
            '
            'lblMonth4
            '
            Me.lblMonth4.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth4.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth4.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth4.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth4.Height = 0.2!
            Me.lblMonth4.HyperLink = Nothing
            Me.lblMonth4.Left = 4.875!
            Me.lblMonth4.Name = "lblMonth4"
            Me.lblMonth4.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
            Me.lblMonth4.Tag = "heading"
            Me.lblMonth4.Text = "April"
            Me.lblMonth4.Top = 0.01041667!
            Me.lblMonth4.Width = 0.5625!
            '
            'lblMonth3
            '
            Me.lblMonth3.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth3.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth3.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth3.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth3.Height = 0.2!
            Me.lblMonth3.HyperLink = Nothing
            Me.lblMonth3.Left = 4.3125!
            Me.lblMonth3.Name = "lblMonth3"
            Me.lblMonth3.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth3.Tag = "heading"
            Me.lblMonth3.Text = "March"
            Me.lblMonth3.Top = 0.01041667!
            Me.lblMonth3.Width = 0.5625!
            '
            'Label10
            '
            Me.Label10.Border.BottomColor = System.Drawing.Color.Black
            Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label10.Border.LeftColor = System.Drawing.Color.Black
            Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label10.Border.RightColor = System.Drawing.Color.Black
            Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label10.Border.TopColor = System.Drawing.Color.Black
            Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label10.Height = 0.2!
            Me.Label10.HyperLink = Nothing
            Me.Label10.Left = 0.0!
            Me.Label10.Name = "Label10"
            Me.Label10.Style = "font-weight: bold; "
            Me.Label10.Tag = "heading"
            Me.Label10.Text = "GL Account"
            Me.Label10.Top = 0.01041667!
            Me.Label10.Width = 2.125!
            '
            'lblMonth1
            '
            Me.lblMonth1.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth1.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth1.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth1.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth1.Height = 0.2!
            Me.lblMonth1.HyperLink = Nothing
            Me.lblMonth1.Left = 3.1875!
            Me.lblMonth1.Name = "lblMonth1"
            Me.lblMonth1.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth1.Tag = "heading"
            Me.lblMonth1.Text = "January"
            Me.lblMonth1.Top = 0.01041667!
            Me.lblMonth1.Width = 0.5625!
            '
            'lblMonth2
            '
            Me.lblMonth2.Border.BottomColor = System.Drawing.Color.Black
            Me.lblMonth2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth2.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMonth2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth2.Border.RightColor = System.Drawing.Color.Black
            Me.lblMonth2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth2.Border.TopColor = System.Drawing.Color.Black
            Me.lblMonth2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMonth2.Height = 0.2!
            Me.lblMonth2.HyperLink = Nothing
            Me.lblMonth2.Left = 3.75!
            Me.lblMonth2.Name = "lblMonth2"
            Me.lblMonth2.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.lblMonth2.Tag = "heading"
            Me.lblMonth2.Text = "February"
            Me.lblMonth2.Top = 0.01041667!
            Me.lblMonth2.Width = 0.5625!
            '
            'Label15
            '
            Me.Label15.Border.BottomColor = System.Drawing.Color.Black
            Me.Label15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label15.Border.LeftColor = System.Drawing.Color.Black
            Me.Label15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label15.Border.RightColor = System.Drawing.Color.Black
            Me.Label15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label15.Border.TopColor = System.Drawing.Color.Black
            Me.Label15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label15.Height = 0.2!
            Me.Label15.HyperLink = Nothing
            Me.Label15.Left = 2.625!
            Me.Label15.Name = "Label15"
            Me.Label15.Style = "ddo-char-set: 1; font-weight: bold; font-size: 7pt; "
            Me.Label15.Tag = "heading"
            Me.Label15.Text = "Year"
            Me.Label15.Top = 0.01041667!
            Me.Label15.Width = 0.5625!
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDatePrinted})
            Me.PageFooter.Height = 0.0!
            Me.PageFooter.Name = "PageFooter"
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
            Me.txtDatePrinted.Left = 7.75!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.0625!
            Me.txtDatePrinted.Width = 2.1875!
            '
            'rptFinancialBudget
            '
            Me.MasterReport = False
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 10.0!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
                        "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
                        "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
                        "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtYear, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMon12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' WithEvents is required for the Handles PageHeader.Format and Handles Detail.Format
        ''' clauses below to compile and attach.
        ''' </summary>
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        ''' <summary>
        ''' The designer texts January through December are only initial values; ReportStart
        ''' overwrites all twelve. Label10 and Label15 are the fixed GL Account and Year titles.
        ''' </summary>
        Private lblMonth12 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth11 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth10 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth9 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth8 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth7 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth6 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth5 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth4 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth3 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth1 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblMonth2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Declared as a Label even though it is data-bound through DataField. Its designed Left of
        ''' 0.0833 is replaced on every row, so a level-0 name starts at 0.
        ''' </summary>
        Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.Label
        Private txtYear As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Month columns are 0.5625 wide and packed edge to edge from 3.1875. Month12 therefore
        ''' ends at 9.9375, inside the 10-inch PrintWidth. Each txtMonN sits under the lblMonthN
        ''' with the same number.
        ''' </summary>
        Private txtMon1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtMon12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line As GrapeCity.ActiveReports.SectionReportModel.Line
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' Left empty because the header titles are set once in ReportStart, not per page.
        ''' </summary>
        Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format

        End Sub

        ''' <summary>
        ''' strMonth(12) declares thirteen slots, 0 to 12, and only 0 to 11 are filled. The Int16
        ''' counter widens to Integer for MonthName.
        ''' </summary>
        Private Sub rptFinancialBudget_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            Dim i As Int16
            Dim intMonth As Int16
            Dim strMonth(12) As String

            ' FirstMonth must be 1 to 12 when the report starts, because MonthName rejects values
            ' outside its range. Only the value 13 wraps, so a start above 12 never comes back to
            ' January.
            intMonth = FirstMonth

            ' This builds twelve headings starting from FirstMonth and wrapping after December.
            ' For example, FirstMonth 10 gives October, November, December, January and so on
            ' through September.
            For i = 0 To 11
                ' MonthName returns the name for the current culture, so the headings follow the
                ' running culture rather than the English designer texts.
                strMonth(i) = MonthName(intMonth)
                intMonth = intMonth + 1
                If intMonth = 13 Then intMonth = 1
            Next

            ' Only the headings rotate, so the Month1 field must hold the amount for FirstMonth,
            ' Month2 the next month, and so on.
            lblMonth1.Text = strMonth(0)
            lblMonth2.Text = strMonth(1)
            lblMonth3.Text = strMonth(2)
            lblMonth4.Text = strMonth(3)
            lblMonth5.Text = strMonth(4)
            lblMonth6.Text = strMonth(5)
            lblMonth7.Text = strMonth(6)
            lblMonth8.Text = strMonth(7)
            lblMonth9.Text = strMonth(8)
            lblMonth10.Text = strMonth(9)
            lblMonth11.Text = strMonth(10)
            lblMonth12.Text = strMonth(11)

            ' Detail_Format changes txtAccountName.Width on every row, so the designed width is
            ' captured once here as the base. Without it, the indent would shrink the column
            ' further on each row.
            accountNameWidth = txtAccountName.Width

            ' The title passed to setLayout comes from localize, given the key and the English
            ' text in one pipe-delimited string.
            setLayout(Me, localize("|35890|Financial Budget Report|"), 1, "", 1, , "")

        End Sub

        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' The name is indented 0.25 inch per DisplayLevel, and a null level counts as 0. Width
            ' shrinks by the same amount, so the right edge stays at 2.4375, just before the Year
            ' column at 2.625. For example, level 2 gives Left 0.5 and Width 1.9375. Width stays
            ' positive only while the level is below 9.75.
            txtAccountName.Left = m.OverrideNull(Fields("DisplayLevel").Value, 0) * 0.25
            ' DisplayLevel is read separately for Left and Width, and the two expressions must use
            ' the same multiplier to keep the right edge fixed. For example, level 3 gives Left
            ' 0.75 and Width 1.6875, and 0.75 plus 1.6875 is 2.4375.
            txtAccountName.Width = accountNameWidth - m.OverrideNull(Fields("DisplayLevel").Value, 0) * 0.25
            ' The same control instances are reused for every row, so both branches set Font and
            ' Visible explicitly. Otherwise bold text or hidden amounts would carry over from a
            ' summary row into the next row.
            If (Fields("Rollup").Value = 1) Then
                ' Reached only when Rollup equals 1; any other value, including 0, goes to the
                ' Else branch. A summary row shows only its bolded, indented name, while the year
                ' and all twelve month boxes are hidden.
                txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                txtYear.Visible = False
                txtMon1.Visible = False
                txtMon2.Visible = False
                txtMon3.Visible = False
                txtMon4.Visible = False
                txtMon5.Visible = False
                txtMon6.Visible = False
                txtMon7.Visible = False
                txtMon8.Visible = False
                txtMon9.Visible = False
                txtMon10.Visible = False
                txtMon11.Visible = False
                txtMon12.Visible = False
            Else
                ' A new Font is built from the current one on every regular row. This clears the
                ' bold style that a preceding summary row may have applied.
                txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)

                txtYear.Visible = True
                ' The bound value is already in Text when Format runs, so clearing it here blanks
                ' a null or zero amount for this row only. Non-zero amounts keep their bound,
                ' formatted value.
                If (m.OverrideNull(Fields("Year").Value, 0) = 0) Then
                    ' Only the displayed text is blanked; the bound field value is unchanged. A
                    ' negative amount is non-zero and keeps its formatted text.
                    txtYear.Text = ""
                End If
                txtMon1.Visible = True
                ' Each month repeats the Year rule independently, so a row can show some months
                ' and blank others. For example, Month1 of 0 prints empty while Month2 of 500
                ' prints its formatted value.
                If (m.OverrideNull(Fields("Month1").Value, 0) = 0) Then
                    txtMon1.Text = ""
                End If
                txtMon2.Visible = True
                If (m.OverrideNull(Fields("Month2").Value, 0) = 0) Then
                    txtMon2.Text = ""
                End If
                txtMon3.Visible = True
                If (m.OverrideNull(Fields("Month3").Value, 0) = 0) Then
                    txtMon3.Text = ""
                End If
                txtMon4.Visible = True
                If (m.OverrideNull(Fields("Month4").Value, 0) = 0) Then
                    txtMon4.Text = ""
                End If
                txtMon5.Visible = True
                If (m.OverrideNull(Fields("Month5").Value, 0) = 0) Then
                    txtMon5.Text = ""
                End If
                txtMon6.Visible = True
                If (m.OverrideNull(Fields("Month6").Value, 0) = 0) Then
                    txtMon6.Text = ""
                End If
                txtMon7.Visible = True
                If (m.OverrideNull(Fields("Month7").Value, 0) = 0) Then
                    txtMon7.Text = ""
                End If
                txtMon8.Visible = True
                If (m.OverrideNull(Fields("Month8").Value, 0) = 0) Then
                    txtMon8.Text = ""
                End If
                txtMon9.Visible = True
                If (m.OverrideNull(Fields("Month9").Value, 0) = 0) Then
                    txtMon9.Text = ""
                End If
                txtMon10.Visible = True
                If (m.OverrideNull(Fields("Month10").Value, 0) = 0) Then
                    txtMon10.Text = ""
                End If
                txtMon11.Visible = True
                If (m.OverrideNull(Fields("Month11").Value, 0) = 0) Then
                    txtMon11.Text = ""
                End If
                txtMon12.Visible = True
                ' This is the last column. Every box that a summary row hid has now been made
                ' visible again, so the regular row shows all thirteen amount columns.
                If (m.OverrideNull(Fields("Month12").Value, 0) = 0) Then
                    txtMon12.Text = ""
                End If
            End If
        End Sub
    End Class
End Namespace
