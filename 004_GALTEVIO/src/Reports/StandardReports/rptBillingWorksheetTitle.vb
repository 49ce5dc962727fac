' Builds a landscape billing worksheet with one row per title: its description, estimated and
' actual hours and labor, and the billed, to-bill and variance amounts, followed by subtotals in
' GroupFooter2. The caller sets mlBillingKey, iBill and iChangesOnly and supplies the data source
' before the report runs. ReportStart first rebuilds the column grid from the top header labels.
' Then each Detail_Format call asks BuildSQL for that title's labor transactions, runs the query
' through the shared DAL instance and attaches a new rptBillingWorksheetDetail to srToBill.
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
Public Class rptBillingWorksheetTitle
    Inherits Framework.ActiveReportBase
    ''' <summary>
    ''' The subtotal boxes in GroupFooter2 name this section as their SummaryGroup.
    ''' </summary>
    Friend WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtTotEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotToBill As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Read by BuildSQL on every detail row. Only the value 1 changes the query.
    ''' </summary>
    Public iChangesOnly As Integer = 0
    ''' <summary>
    ''' Read by BuildSQL on every detail row. Only the value 1 adds BillingAction 1 to the filter.
    ''' </summary>
    Public iBill As Integer = 0
    ''' <summary>
    ''' One DAL instance serves every Detail_Format call, so it is reset before each query.
    ''' </summary>
    Dim d As New DAL
    Public mlBillingKey As Long

#Region " ActiveReports Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Called after InitializeComponent, so every control named in the argument already exists.
        ' The argument lists fifteen text boxes, each with an empty object, and no labels.
        loadLanguage("{'txtActHours':{},'txtTotEstLabor':{},'txtBilled':{},'txtVariance':{},'txtTotActLabor':{},'txtTotVariance':{},'txtEstHours':{},'txtToBill':{},'txtTotEstHours':{},'txtTotActHours':{},'txtTotBilled':{},'txtService':{},'txtEstLabor':{},'txtActLabor':{},'txtTotToBill':{}}")
    End Sub

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private lblService As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTopHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTopLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTopBilling As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEstLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblActLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblToBill As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblVariance As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtService As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtToBill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The designer leaves Report as Nothing. Detail_Format assigns a new report here for each row.
    ''' </summary>
    Private srToBill As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetTitle))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtService = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.srToBill = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.lblService = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblTopHours = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblTopLabor = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblTopBilling = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblActHours = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblEstLabor = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblActLabor = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblToBill = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblVariance = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtTotEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtService, Me.txtEstHours, Me.txtEstLabor, Me.txtActHours, Me.txtActLabor, Me.txtBilled, Me.txtToBill, Me.txtVariance, Me.srToBill})
        Me.Detail.Height = 0.34375!
        Me.Detail.Name = "Detail"
        '
        'txtService
        '
        Me.txtService.DataField = "Description"
        Me.txtService.Height = 0.2!
        Me.txtService.Left = 0.0!
        Me.txtService.Name = "txtService"
        Me.txtService.Style = "font-size: 7pt"
        Me.txtService.Text = Nothing
        Me.txtService.Top = 0.0!
        Me.txtService.Width = 2.145833!
        '
        'txtEstHours
        '
        Me.txtEstHours.DataField = "EstimatedHours"
        Me.txtEstHours.Height = 0.2!
        Me.txtEstHours.Left = 2.479167!
        Me.txtEstHours.Name = "txtEstHours"
        Me.txtEstHours.OutputFormat = resources.GetString("txtEstHours.OutputFormat")
        Me.txtEstHours.Style = "font-size: 7pt; text-align: right"
        Me.txtEstHours.Text = Nothing
        Me.txtEstHours.Top = 0.0!
        Me.txtEstHours.Width = 0.6041666!
        '
        'txtEstLabor
        '
        Me.txtEstLabor.DataField = "EstimatedLabor"
        Me.txtEstLabor.Height = 0.2!
        Me.txtEstLabor.Left = 4.5625!
        Me.txtEstLabor.Name = "txtEstLabor"
        Me.txtEstLabor.OutputFormat = resources.GetString("txtEstLabor.OutputFormat")
        Me.txtEstLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtEstLabor.Text = Nothing
        Me.txtEstLabor.Top = 0.0!
        Me.txtEstLabor.Width = 0.6041666!
        '
        'txtActHours
        '
        Me.txtActHours.DataField = "ActHrs"
        Me.txtActHours.Height = 0.2!
        Me.txtActHours.Left = 3.427083!
        Me.txtActHours.Name = "txtActHours"
        Me.txtActHours.OutputFormat = resources.GetString("txtActHours.OutputFormat")
        Me.txtActHours.Style = "font-size: 7pt; text-align: right"
        Me.txtActHours.Text = Nothing
        Me.txtActHours.Top = 0.0!
        Me.txtActHours.Width = 0.6041666!
        '
        'txtActLabor
        '
        Me.txtActLabor.DataField = "ActAmt"
        Me.txtActLabor.Height = 0.2!
        Me.txtActLabor.Left = 6.010417!
        Me.txtActLabor.Name = "txtActLabor"
        Me.txtActLabor.OutputFormat = resources.GetString("txtActLabor.OutputFormat")
        Me.txtActLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtActLabor.Text = Nothing
        Me.txtActLabor.Top = 0.0!
        Me.txtActLabor.Width = 0.6041666!
        '
        'txtBilled
        '
        Me.txtBilled.DataField = "AmountBilled"
        Me.txtBilled.Height = 0.2!
        Me.txtBilled.Left = 7.458333!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0.0!
        Me.txtBilled.Width = 0.75!
        '
        'txtToBill
        '
        Me.txtToBill.DataField = "AmountToBeBilled"
        Me.txtToBill.Height = 0.2!
        Me.txtToBill.Left = 8.197917!
        Me.txtToBill.Name = "txtToBill"
        Me.txtToBill.OutputFormat = resources.GetString("txtToBill.OutputFormat")
        Me.txtToBill.Style = "font-size: 7pt; text-align: right"
        Me.txtToBill.Text = Nothing
        Me.txtToBill.Top = 0.0!
        Me.txtToBill.Width = 0.75!
        '
        'txtVariance
        '
        Me.txtVariance.DataField = "AmountVariance"
        Me.txtVariance.Height = 0.2!
        Me.txtVariance.Left = 9.03125!
        Me.txtVariance.Name = "txtVariance"
        Me.txtVariance.OutputFormat = resources.GetString("txtVariance.OutputFormat")
        Me.txtVariance.Style = "font-size: 7pt; text-align: right"
        Me.txtVariance.Text = Nothing
        Me.txtVariance.Top = 0.0!
        Me.txtVariance.Width = 0.75!
        '
        'srToBill
        '
        Me.srToBill.CloseBorder = False
        Me.srToBill.Height = 0.1041667!
        Me.srToBill.Left = 0.05208333!
        Me.srToBill.Name = "srToBill"
        Me.srToBill.Report = Nothing
        Me.srToBill.Top = 0.21875!
        Me.srToBill.Width = 9.885417!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblService, Me.lblTopHours, Me.lblTopLabor, Me.lblTopBilling, Me.lblEstHours, Me.lblActHours, Me.lblEstLabor, Me.lblActLabor, Me.lblBilled, Me.lblToBill, Me.lblVariance})
        Me.ReportHeader.Height = 0.3333333!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblService
        '
        Me.lblService.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.Height = 0.165!
        Me.lblService.HyperLink = Nothing
        Me.lblService.Left = 0.0!
        Me.lblService.Name = "lblService"
        Me.lblService.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblService.Text = "Title"
        Me.lblService.Top = 0.165!
        Me.lblService.Width = 2.270833!
        '
        'lblTopHours
        '
        Me.lblTopHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopHours.Height = 0.165!
        Me.lblTopHours.HyperLink = Nothing
        Me.lblTopHours.Left = 2.270833!
        Me.lblTopHours.Name = "lblTopHours"
        Me.lblTopHours.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblTopHours.Text = "Hours"
        Me.lblTopHours.Top = 0.0!
        Me.lblTopHours.Width = 2.1875!
        '
        'lblTopLabor
        '
        Me.lblTopLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopLabor.Height = 0.165!
        Me.lblTopLabor.HyperLink = Nothing
        Me.lblTopLabor.Left = 4.458333!
        Me.lblTopLabor.Name = "lblTopLabor"
        Me.lblTopLabor.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblTopLabor.Text = "Labor"
        Me.lblTopLabor.Top = 0.0!
        Me.lblTopLabor.Width = 2.489583!
        '
        'lblTopBilling
        '
        Me.lblTopBilling.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Height = 0.165!
        Me.lblTopBilling.HyperLink = Nothing
        Me.lblTopBilling.Left = 6.96875!
        Me.lblTopBilling.Name = "lblTopBilling"
        Me.lblTopBilling.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblTopBilling.Text = "Billing"
        Me.lblTopBilling.Top = 0.0!
        Me.lblTopBilling.Width = 2.916667!
        '
        'lblEstHours
        '
        Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Height = 0.165!
        Me.lblEstHours.HyperLink = Nothing
        Me.lblEstHours.Left = 2.239583!
        Me.lblEstHours.Name = "lblEstHours"
        Me.lblEstHours.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblEstHours.Text = "Estimate"
        Me.lblEstHours.Top = 0.1858333!
        Me.lblEstHours.Width = 1.03125!
        '
        'lblActHours
        '
        Me.lblActHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Height = 0.165!
        Me.lblActHours.HyperLink = Nothing
        Me.lblActHours.Left = 3.25!
        Me.lblActHours.Name = "lblActHours"
        Me.lblActHours.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblActHours.Text = "Actual"
        Me.lblActHours.Top = 0.1754167!
        Me.lblActHours.Width = 1.208333!
        '
        'lblEstLabor
        '
        Me.lblEstLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Height = 0.165!
        Me.lblEstLabor.HyperLink = Nothing
        Me.lblEstLabor.Left = 4.46875!
        Me.lblEstLabor.Name = "lblEstLabor"
        Me.lblEstLabor.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblEstLabor.Text = "Estimate"
        Me.lblEstLabor.Top = 0.1441667!
        Me.lblEstLabor.Width = 1.177083!
        '
        'lblActLabor
        '
        Me.lblActLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Height = 0.165!
        Me.lblActLabor.HyperLink = Nothing
        Me.lblActLabor.Left = 5.666667!
        Me.lblActLabor.Name = "lblActLabor"
        Me.lblActLabor.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblActLabor.Text = "Actual"
        Me.lblActLabor.Top = 0.1754167!
        Me.lblActLabor.Width = 1.208333!
        '
        'lblBilled
        '
        Me.lblBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Height = 0.165!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 7.020833!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0.165!
        Me.lblBilled.Width = 1.072917!
        '
        'lblToBill
        '
        Me.lblToBill.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Height = 0.165!
        Me.lblToBill.HyperLink = Nothing
        Me.lblToBill.Left = 8.041667!
        Me.lblToBill.Name = "lblToBill"
        Me.lblToBill.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblToBill.Text = "To Bill"
        Me.lblToBill.Top = 0.165!
        Me.lblToBill.Width = 0.8854167!
        '
        'lblVariance
        '
        Me.lblVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Height = 0.165!
        Me.lblVariance.HyperLink = Nothing
        Me.lblVariance.Left = 8.927083!
        Me.lblVariance.Name = "lblVariance"
        Me.lblVariance.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" & _
            "r"
        Me.lblVariance.Text = "Variance"
        Me.lblVariance.Top = 0.165!
        Me.lblVariance.Width = 0.9270833!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.04166667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Height = 0.01041667!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotEstHours, Me.txtTotActHours, Me.txtTotEstLabor, Me.txtTotActLabor, Me.txtTotBilled, Me.txtTotToBill, Me.txtTotVariance})
        Me.GroupFooter2.Height = 0.25!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtTotEstHours
        '
        Me.txtTotEstHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstHours.DataField = "EstimatedHours"
        Me.txtTotEstHours.Height = 0.2!
        Me.txtTotEstHours.Left = 2.479!
        Me.txtTotEstHours.Name = "txtTotEstHours"
        Me.txtTotEstHours.OutputFormat = resources.GetString("txtTotEstHours.OutputFormat")
        Me.txtTotEstHours.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstHours.SummaryGroup = "GroupHeader2"
        Me.txtTotEstHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstHours.Text = Nothing
        Me.txtTotEstHours.Top = 0.0!
        Me.txtTotEstHours.Width = 0.6041666!
        '
        'txtTotActHours
        '
        Me.txtTotActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActHours.DataField = "ActHrs"
        Me.txtTotActHours.Height = 0.2!
        Me.txtTotActHours.Left = 3.427!
        Me.txtTotActHours.Name = "txtTotActHours"
        Me.txtTotActHours.OutputFormat = resources.GetString("txtTotActHours.OutputFormat")
        Me.txtTotActHours.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActHours.SummaryGroup = "GroupHeader2"
        Me.txtTotActHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActHours.Text = Nothing
        Me.txtTotActHours.Top = 0.0!
        Me.txtTotActHours.Width = 0.6041666!
        '
        'txtTotEstLabor
        '
        Me.txtTotEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstLabor.DataField = "EstimatedLabor"
        Me.txtTotEstLabor.Height = 0.2!
        Me.txtTotEstLabor.Left = 4.563!
        Me.txtTotEstLabor.Name = "txtTotEstLabor"
        Me.txtTotEstLabor.OutputFormat = resources.GetString("txtTotEstLabor.OutputFormat")
        Me.txtTotEstLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstLabor.SummaryGroup = "GroupHeader2"
        Me.txtTotEstLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstLabor.Text = Nothing
        Me.txtTotEstLabor.Top = 0.0!
        Me.txtTotEstLabor.Width = 0.6041666!
        '
        'txtTotActLabor
        '
        Me.txtTotActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActLabor.DataField = "ActAmt"
        Me.txtTotActLabor.Height = 0.2!
        Me.txtTotActLabor.Left = 6.01!
        Me.txtTotActLabor.Name = "txtTotActLabor"
        Me.txtTotActLabor.OutputFormat = resources.GetString("txtTotActLabor.OutputFormat")
        Me.txtTotActLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActLabor.SummaryGroup = "GroupHeader2"
        Me.txtTotActLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActLabor.Text = Nothing
        Me.txtTotActLabor.Top = 0.0!
        Me.txtTotActLabor.Width = 0.6041666!
        '
        'txtTotBilled
        '
        Me.txtTotBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotBilled.DataField = "AmountBilled"
        Me.txtTotBilled.Height = 0.2!
        Me.txtTotBilled.Left = 7.458!
        Me.txtTotBilled.Name = "txtTotBilled"
        Me.txtTotBilled.OutputFormat = resources.GetString("txtTotBilled.OutputFormat")
        Me.txtTotBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtTotBilled.SummaryGroup = "GroupHeader2"
        Me.txtTotBilled.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotBilled.Text = Nothing
        Me.txtTotBilled.Top = 0.0!
        Me.txtTotBilled.Width = 0.75!
        '
        'txtTotToBill
        '
        Me.txtTotToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotToBill.DataField = "AmountToBeBilled"
        Me.txtTotToBill.Height = 0.2!
        Me.txtTotToBill.Left = 8.198!
        Me.txtTotToBill.Name = "txtTotToBill"
        Me.txtTotToBill.OutputFormat = resources.GetString("txtTotToBill.OutputFormat")
        Me.txtTotToBill.Style = "font-size: 7pt; text-align: right"
        Me.txtTotToBill.SummaryGroup = "GroupHeader2"
        Me.txtTotToBill.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotToBill.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotToBill.Text = Nothing
        Me.txtTotToBill.Top = 0.0!
        Me.txtTotToBill.Width = 0.75!
        '
        'txtTotVariance
        '
        Me.txtTotVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotVariance.DataField = "AmountVariance"
        Me.txtTotVariance.Height = 0.2!
        Me.txtTotVariance.Left = 9.031!
        Me.txtTotVariance.Name = "txtTotVariance"
        Me.txtTotVariance.OutputFormat = resources.GetString("txtTotVariance.OutputFormat")
        Me.txtTotVariance.Style = "font-size: 7pt; text-align: right"
        Me.txtTotVariance.SummaryGroup = "GroupHeader2"
        Me.txtTotVariance.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotVariance.Text = Nothing
        Me.txtTotVariance.Top = 0.0!
        Me.txtTotVariance.Width = 0.75!
        '
        'rptBillingWorksheetTitle
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" & _
                    "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" & _
                    "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" & _
                    "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the header grid from the positions of lblTopHours, lblTopLabor and lblTopBilling
    ''' and the widths of the first sub-column labels, overriding the designer values. Each Left is
    ''' built from one set just before it, so the order of these lines matters. For example,
    ''' lblTopLabor.Left = 2.270833 + 2.1875 = 4.458333.
    ''' </summary>
    Private Sub rptBillingWorksheetTitle_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' All three block headings share one top edge, taken from lblTopHours (0 in the designer).
        lblTopLabor.Top = lblTopHours.Top
        lblTopBilling.Top = lblTopHours.Top
        ' The second header row sits directly under the first: 0 + 0.165 = 0.165.
        lblService.Top = lblTopHours.Top + lblTopHours.Height
        ' These lines replace the uneven designer tops, such as 0.1858333 and 0.1441667, so the
        ' second header row lines up.
        lblEstHours.Top = lblService.Top
        lblEstLabor.Top = lblService.Top
        lblActHours.Top = lblService.Top
        lblActLabor.Top = lblService.Top
        lblToBill.Top = lblService.Top
        lblBilled.Top = lblService.Top
        lblVariance.Top = lblService.Top

        ' The title column fills the space up to the Hours block: 2.270833 - 0 = 2.270833.
        lblService.Width = lblTopHours.Left - lblService.Left
        lblTopLabor.Left = lblTopHours.Left + lblTopHours.Width
        ' Billing follows Labor: 4.458333 + 2.489583 = 6.947916, which replaces the designer's
        ' 6.96875.
        lblTopBilling.Left = lblTopLabor.Left + lblTopLabor.Width
        lblEstHours.Left = lblTopHours.Left
        ' Actual starts where Estimate ends: 2.270833 + 1.03125 = 3.302083. The designer widths of
        ' lblEstHours, lblEstLabor, lblBilled and lblToBill are kept.
        lblActHours.Left = lblEstHours.Left + lblEstHours.Width
        ' The Actual column takes what Estimate leaves of the Hours block: 2.1875 - 1.03125 =
        ' 1.15625.
        lblActHours.Width = lblTopHours.Width - lblEstHours.Width
        lblEstLabor.Left = lblTopLabor.Left
        ' 4.458333 + 1.177083 = 5.635416. The width on the next line is 2.489583 - 1.177083 =
        ' 1.3125.
        lblActLabor.Left = lblEstLabor.Left + lblEstLabor.Width
        lblActLabor.Width = lblTopLabor.Width - lblEstLabor.Width
        lblBilled.Left = lblTopBilling.Left
        ' 6.947916 + 1.072917 = 8.020833. Variance then starts at 8.020833 + 0.8854167 = 8.90625
        ' and ends at 9.864583, the right edge of the Billing block.
        lblToBill.Left = lblBilled.Left + lblBilled.Width
        lblVariance.Left = lblToBill.Left + lblToBill.Width
        ' Variance takes the rest of the Billing block: 2.916667 - (1.072917 + 0.8854167) =
        ' 0.9583333.
        lblVariance.Width = lblTopBilling.Width - (lblBilled.Width + lblToBill.Width)

        ' Detail and subtotal boxes copy the label geometry, so they must run after all label
        ' positions are final.
        txtService.Left = lblService.Left
        txtService.Width = lblService.Width
        txtEstHours.Left = lblEstHours.Left
        txtEstHours.Width = lblEstHours.Width
        ' The subtotal boxes in GroupFooter2 take the same columns, so the totals sit under the
        ' detail values.
        txtTotEstHours.Left = lblEstHours.Left
        txtTotEstHours.Width = lblEstHours.Width
        txtEstLabor.Left = lblEstLabor.Left
        txtEstLabor.Width = lblEstLabor.Width
        txtTotEstLabor.Left = lblEstLabor.Left
        txtTotEstLabor.Width = lblEstLabor.Width
        txtActHours.Left = lblActHours.Left
        txtActHours.Width = lblActHours.Width
        txtTotActHours.Left = lblActHours.Left
        txtTotActHours.Width = lblActHours.Width
        txtActLabor.Left = lblActLabor.Left
        txtActLabor.Width = lblActLabor.Width
        txtTotActLabor.Left = lblActLabor.Left
        txtTotActLabor.Width = lblActLabor.Width
        txtBilled.Left = lblBilled.Left
        txtBilled.Width = lblBilled.Width
        txtTotBilled.Left = lblBilled.Left
        txtTotBilled.Width = lblBilled.Width
        txtToBill.Left = lblToBill.Left
        txtToBill.Width = lblToBill.Width
        txtTotToBill.Left = lblToBill.Left
        txtTotToBill.Width = lblToBill.Width
        txtVariance.Left = lblVariance.Left
        txtVariance.Width = lblVariance.Width
        txtTotVariance.Left = lblVariance.Left
        txtTotVariance.Width = lblVariance.Width
    End Sub

    ''' <summary>
    ''' Runs once per title row and builds a new sub-report of that title's labor transactions. When
    ''' the query returns nothing, the sub-report is hidden.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sSQL As String
        Dim iTitleKey As Long
        ' Never changed in this method, so every sub-report gets True.
        Dim bToBillOnly As Boolean = True
        Dim dv As DataView
        Dim sub_rpt As rptBillingWorksheetDetail

        iTitleKey = OverrideNull(Me.Fields.Item("TitleKey").Value, 0L)
        ' Null and negative keys both become 0. This matches ISNULL(TitleKey, 0) in the query, so
        ' a row without a title picks up transactions that have no title.
        If iTitleKey < 0 Then iTitleKey = 0
        ' The query text carries its values inline, so no parameters from an earlier row's query
        ' should stay on the shared DAL.
        d.RemoveParameters(False)
        sSQL = BuildSQL(iTitleKey)

        ' The SQL string is run as plain text. The result is read only when d.Populated is set.
        dv = d.ExecuteDataView(CommandType.Text, sSQL)

        If d.Populated Then
            ' A new instance is built for each row because srToBill.Report is replaced on every
            ' row.
            sub_rpt = New rptBillingWorksheetDetail
            ' The culture is passed down so the sub-report formats values the same way as this
            ' report.
            sub_rpt.culture = culture
            sub_rpt.mbToBillOnly = bToBillOnly
            ' Transactions are sorted by date before binding. The sub-report reads them in that
            ' order.
            dv.Sort = "TransactionDate"
            sub_rpt.DataSource = dv
            ' Visible is set on both branches so that one row's hidden sub-report does not carry
            ' over to the next row.
            srToBill.Visible = True
            srToBill.Report = sub_rpt
        Else
            ' Detail.CanShrink is True, so a hidden sub-report lets the row shrink.
            srToBill.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds one query per title by joining numeric values into the text. For example,
    ''' mlBillingKey 12, lTitleKey 5, iBill 1 and iChangesOnly 0 give "... where BillingKey = 12 and
    ''' Type = 'LABOR' and ISNULL(TitleKey, 0) = 5 AND BillingAction IN (-1,1)".
    ''' </summary>
    Private Function BuildSQL(ByVal lTitleKey As Long) As String
        Dim strSQL As New System.Text.StringBuilder
        Dim sAction As String

        ' Every view column is returned, including TransactionDate, which Detail_Format sorts on.
        strSQL.Append("select * from vBillingGetTransactions")
        ' mlBillingKey must be set before the report runs. At its default of 0 the query filters
        ' on billing key 0.
        strSQL.Append(" where BillingKey = " & mlBillingKey)
        ' Only LABOR transactions are listed, which matches the hours and labor columns of the
        ' parent row.
        strSQL.Append(" and Type = 'LABOR' ")
        strSQL.Append(" and ISNULL(TitleKey, 0) = " & lTitleKey)

        ' BillingAction -1 is always included. Only iBill = 1 adds 1, giving "IN (-1,1)". Any
        ' other value acts like 0.
        sAction = "-1"
        If iBill = 1 Then
            sAction &= ",1"
        End If
        strSQL.Append(" AND BillingAction IN (" & sAction & ") ")

        ' Only iChangesOnly = 1 limits the list to rows that have an EditorKey.
        If iChangesOnly = 1 Then
            strSQL.Append(" AND EditorKey IS NOT NULL ")
        End If

        Return strSQL.ToString
    End Function

End Class
End Namespace
