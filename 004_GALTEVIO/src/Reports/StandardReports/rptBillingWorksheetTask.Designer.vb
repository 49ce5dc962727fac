Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheetTask

#Region "ActiveReport Designer generated code"

	Private WithEvents txtPercComp As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Friend WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Friend WithEvents txtTotEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents txtTotEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents txtTotEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotOpenPO As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotActExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotToBill As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	'NOTE: The following procedure is required by the ActiveReport Designer
	'It can be modified using the ActiveReport Designer.
	'Do not modify it using the code editor.
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
	Private lblTaskName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblToBill As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblTopBudget As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblTopActual As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblTopBilling As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblActLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblActExpenses As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblPercComp As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblActHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblEstLabor As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblOpenPO As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblEstExpenses As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private lblVariance As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private txtTaskName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtActLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtActExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtOpenPO As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtToBill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private srToBill As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetTask))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercComp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOpenPO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srToBill = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblTaskName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblToBill = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTopBudget = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTopActual = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTopBilling = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActExpenses = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPercComp = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOpenPO = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblVariance = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotActLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotOpenPO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotActExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpenPO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPercComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOpenPO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotOpenPO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskName, Me.txtEstHours, Me.txtEstLabor, Me.txtEstExpenses, Me.txtPercComp, Me.txtActHours, Me.txtActLabor, Me.txtActExpenses, Me.txtOpenPO, Me.txtBilled, Me.txtToBill, Me.txtVariance, Me.srToBill})
        Me.Detail.Height = 0.34375!
        Me.Detail.Name = "Detail"
        '
        'txtTaskName
        '
        Me.txtTaskName.DataField = "TaskName"
        Me.txtTaskName.Height = 0.2!
        Me.txtTaskName.Left = 0!
        Me.txtTaskName.Name = "txtTaskName"
        Me.txtTaskName.Style = "font-size: 7pt"
        Me.txtTaskName.Text = Nothing
        Me.txtTaskName.Top = 0!
        Me.txtTaskName.Width = 1.916667!
        '
        'txtEstHours
        '
        Me.txtEstHours.Height = 0.2!
        Me.txtEstHours.Left = 1.979167!
        Me.txtEstHours.Name = "txtEstHours"
        Me.txtEstHours.OutputFormat = resources.GetString("txtEstHours.OutputFormat")
        Me.txtEstHours.Style = "font-size: 7pt; text-align: right"
        Me.txtEstHours.Text = Nothing
        Me.txtEstHours.Top = 0!
        Me.txtEstHours.Width = 0.6041666!
        '
        'txtEstLabor
        '
        Me.txtEstLabor.Height = 0.2!
        Me.txtEstLabor.Left = 2.604167!
        Me.txtEstLabor.Name = "txtEstLabor"
        Me.txtEstLabor.OutputFormat = resources.GetString("txtEstLabor.OutputFormat")
        Me.txtEstLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtEstLabor.Text = Nothing
        Me.txtEstLabor.Top = 0!
        Me.txtEstLabor.Width = 0.6041666!
        '
        'txtEstExpenses
        '
        Me.txtEstExpenses.Height = 0.2!
        Me.txtEstExpenses.Left = 3.291667!
        Me.txtEstExpenses.Name = "txtEstExpenses"
        Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
        Me.txtEstExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtEstExpenses.Text = Nothing
        Me.txtEstExpenses.Top = 0!
        Me.txtEstExpenses.Width = 0.6041666!
        '
        'txtPercComp
        '
        Me.txtPercComp.DataField = "PercComp"
        Me.txtPercComp.Height = 0.2!
        Me.txtPercComp.Left = 4!
        Me.txtPercComp.Name = "txtPercComp"
        Me.txtPercComp.OutputFormat = resources.GetString("txtPercComp.OutputFormat")
        Me.txtPercComp.Style = "font-size: 7pt; text-align: center"
        Me.txtPercComp.Text = Nothing
        Me.txtPercComp.Top = 0!
        Me.txtPercComp.Width = 0.6041666!
        '
        'txtActHours
        '
        Me.txtActHours.DataField = "ActHours"
        Me.txtActHours.Height = 0.2!
        Me.txtActHours.Left = 4.65625!
        Me.txtActHours.Name = "txtActHours"
        Me.txtActHours.OutputFormat = resources.GetString("txtActHours.OutputFormat")
        Me.txtActHours.Style = "font-size: 7pt; text-align: right"
        Me.txtActHours.Text = Nothing
        Me.txtActHours.Top = 0!
        Me.txtActHours.Width = 0.6041666!
        '
        'txtActLabor
        '
        Me.txtActLabor.DataField = "ActualLabor"
        Me.txtActLabor.Height = 0.2!
        Me.txtActLabor.Left = 5.25!
        Me.txtActLabor.Name = "txtActLabor"
        Me.txtActLabor.OutputFormat = resources.GetString("txtActLabor.OutputFormat")
        Me.txtActLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtActLabor.Text = Nothing
        Me.txtActLabor.Top = 0!
        Me.txtActLabor.Width = 0.6041666!
        '
        'txtActExpenses
        '
        Me.txtActExpenses.Height = 0.2!
        Me.txtActExpenses.Left = 6.885417!
        Me.txtActExpenses.Name = "txtActExpenses"
        Me.txtActExpenses.OutputFormat = resources.GetString("txtActExpenses.OutputFormat")
        Me.txtActExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtActExpenses.Text = Nothing
        Me.txtActExpenses.Top = 0!
        Me.txtActExpenses.Width = 0.6041666!
        '
        'txtOpenPO
        '
        Me.txtOpenPO.DataField = "OpenPOAmt"
        Me.txtOpenPO.Height = 0.2!
        Me.txtOpenPO.Left = 6.041667!
        Me.txtOpenPO.Name = "txtOpenPO"
        Me.txtOpenPO.OutputFormat = resources.GetString("txtOpenPO.OutputFormat")
        Me.txtOpenPO.Style = "font-size: 7pt; text-align: right"
        Me.txtOpenPO.Text = Nothing
        Me.txtOpenPO.Top = 0!
        Me.txtOpenPO.Width = 0.6041666!
        '
        'txtBilled
        '
        Me.txtBilled.DataField = "AmountBilled"
        Me.txtBilled.Height = 0.2!
        Me.txtBilled.Left = 7.4375!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0!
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
        Me.txtToBill.Top = 0!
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
        Me.txtVariance.Top = 0!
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
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTaskName, Me.lblEstHours, Me.lblToBill, Me.lblTopBudget, Me.lblTopActual, Me.lblTopBilling, Me.lblActLabor, Me.lblActExpenses, Me.lblPercComp, Me.lblActHours, Me.lblEstLabor, Me.lblOpenPO, Me.lblEstExpenses, Me.lblBilled, Me.lblVariance})
        Me.ReportHeader.Height = 0.3333333!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblTaskName
        '
        Me.lblTaskName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTaskName.Height = 0.165!
        Me.lblTaskName.HyperLink = Nothing
        Me.lblTaskName.Left = 0!
        Me.lblTaskName.Name = "lblTaskName"
        Me.lblTaskName.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblTaskName.Text = "Task"
        Me.lblTaskName.Top = 0.165!
        Me.lblTaskName.Width = 1.90625!
        '
        'lblEstHours
        '
        Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Height = 0.165!
        Me.lblEstHours.HyperLink = Nothing
        Me.lblEstHours.Left = 1.916667!
        Me.lblEstHours.Name = "lblEstHours"
        Me.lblEstHours.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblEstHours.Text = "Hours"
        Me.lblEstHours.Top = 0.165!
        Me.lblEstHours.Width = 0.5520834!
        '
        'lblToBill
        '
        Me.lblToBill.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Height = 0.165!
        Me.lblToBill.HyperLink = Nothing
        Me.lblToBill.Left = 8.28125!
        Me.lblToBill.Name = "lblToBill"
        Me.lblToBill.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblToBill.Text = "To Bill"
        Me.lblToBill.Top = 0.165!
        Me.lblToBill.Width = 0.6458334!
        '
        'lblTopBudget
        '
        Me.lblTopBudget.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBudget.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBudget.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBudget.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBudget.Height = 0.165!
        Me.lblTopBudget.HyperLink = Nothing
        Me.lblTopBudget.Left = 1.916667!
        Me.lblTopBudget.Name = "lblTopBudget"
        Me.lblTopBudget.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblTopBudget.Text = "Budget"
        Me.lblTopBudget.Top = 0!
        Me.lblTopBudget.Width = 2.1875!
        '
        'lblTopActual
        '
        Me.lblTopActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopActual.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopActual.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopActual.Height = 0.165!
        Me.lblTopActual.HyperLink = Nothing
        Me.lblTopActual.Left = 4.104167!
        Me.lblTopActual.Name = "lblTopActual"
        Me.lblTopActual.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblTopActual.Text = "Actual"
        Me.lblTopActual.Top = 0!
        Me.lblTopActual.Width = 3.395833!
        '
        'lblTopBilling
        '
        Me.lblTopBilling.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Height = 0.165!
        Me.lblTopBilling.HyperLink = Nothing
        Me.lblTopBilling.Left = 7.5!
        Me.lblTopBilling.Name = "lblTopBilling"
        Me.lblTopBilling.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblTopBilling.Text = "Billing"
        Me.lblTopBilling.Top = 0!
        Me.lblTopBilling.Width = 2.385417!
        '
        'lblActLabor
        '
        Me.lblActLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActLabor.Height = 0.165!
        Me.lblActLabor.HyperLink = Nothing
        Me.lblActLabor.Left = 5.177083!
        Me.lblActLabor.Name = "lblActLabor"
        Me.lblActLabor.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblActLabor.Text = "Labor"
        Me.lblActLabor.Top = 0.165!
        Me.lblActLabor.Width = 0.6458334!
        '
        'lblActExpenses
        '
        Me.lblActExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExpenses.Height = 0.165!
        Me.lblActExpenses.HyperLink = Nothing
        Me.lblActExpenses.Left = 6.697917!
        Me.lblActExpenses.Name = "lblActExpenses"
        Me.lblActExpenses.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblActExpenses.Text = "Expenses"
        Me.lblActExpenses.Top = 0.1545833!
        Me.lblActExpenses.Width = 0.7708333!
        '
        'lblPercComp
        '
        Me.lblPercComp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercComp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercComp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercComp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercComp.Height = 0.165!
        Me.lblPercComp.HyperLink = Nothing
        Me.lblPercComp.Left = 4.09375!
        Me.lblPercComp.Name = "lblPercComp"
        Me.lblPercComp.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblPercComp.Text = "% Comp"
        Me.lblPercComp.Top = 0.165!
        Me.lblPercComp.Width = 0.5833334!
        '
        'lblActHours
        '
        Me.lblActHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActHours.Height = 0.165!
        Me.lblActHours.HyperLink = Nothing
        Me.lblActHours.Left = 4.677083!
        Me.lblActHours.Name = "lblActHours"
        Me.lblActHours.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblActHours.Text = "Hours"
        Me.lblActHours.Top = 0.165!
        Me.lblActHours.Width = 0.5000001!
        '
        'lblEstLabor
        '
        Me.lblEstLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstLabor.Height = 0.165!
        Me.lblEstLabor.HyperLink = Nothing
        Me.lblEstLabor.Left = 2.46875!
        Me.lblEstLabor.Name = "lblEstLabor"
        Me.lblEstLabor.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblEstLabor.Text = "Labor"
        Me.lblEstLabor.Top = 0.165!
        Me.lblEstLabor.Width = 0.75!
        '
        'lblOpenPO
        '
        Me.lblOpenPO.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPO.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPO.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPO.Height = 0.165!
        Me.lblOpenPO.HyperLink = Nothing
        Me.lblOpenPO.Left = 5.875!
        Me.lblOpenPO.Name = "lblOpenPO"
        Me.lblOpenPO.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblOpenPO.Text = "Open PO"
        Me.lblOpenPO.Top = 0.165!
        Me.lblOpenPO.Width = 0.75!
        '
        'lblEstExpenses
        '
        Me.lblEstExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Height = 0.165!
        Me.lblEstExpenses.HyperLink = Nothing
        Me.lblEstExpenses.Left = 3.21875!
        Me.lblEstExpenses.Name = "lblEstExpenses"
        Me.lblEstExpenses.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblEstExpenses.Text = "Expenses"
        Me.lblEstExpenses.Top = 0.165!
        Me.lblEstExpenses.Width = 0.8229167!
        '
        'lblBilled
        '
        Me.lblBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Height = 0.165!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 7.5!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
    "r"
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0.165!
        Me.lblBilled.Width = 0.78125!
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
        Me.lblVariance.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cente" &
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
        Me.GroupHeader2.Height = 0.25!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotEstHours, Me.txtTotEstLabor, Me.txtTotEstExpenses, Me.txtTotActHours, Me.txtTotActLabor, Me.txtTotOpenPO, Me.txtTotActExpenses, Me.txtTotBilled, Me.txtTotToBill, Me.txtTotVariance})
        Me.GroupFooter2.Height = 0.25!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtTotEstHours
        '
        Me.txtTotEstHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstHours.Height = 0.2!
        Me.txtTotEstHours.Left = 1.9375!
        Me.txtTotEstHours.Name = "txtTotEstHours"
        Me.txtTotEstHours.OutputFormat = resources.GetString("txtTotEstHours.OutputFormat")
        Me.txtTotEstHours.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstHours.SummaryGroup = "GroupHeader2"
        Me.txtTotEstHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstHours.Text = Nothing
        Me.txtTotEstHours.Top = 0!
        Me.txtTotEstHours.Width = 0.6041666!
        '
        'txtTotEstLabor
        '
        Me.txtTotEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstLabor.Height = 0.2!
        Me.txtTotEstLabor.Left = 2.5625!
        Me.txtTotEstLabor.Name = "txtTotEstLabor"
        Me.txtTotEstLabor.OutputFormat = resources.GetString("txtTotEstLabor.OutputFormat")
        Me.txtTotEstLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstLabor.SummaryGroup = "GroupHeader2"
        Me.txtTotEstLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstLabor.Text = Nothing
        Me.txtTotEstLabor.Top = 0!
        Me.txtTotEstLabor.Width = 0.6041666!
        '
        'txtTotEstExpenses
        '
        Me.txtTotEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstExpenses.Height = 0.2!
        Me.txtTotEstExpenses.Left = 3.25!
        Me.txtTotEstExpenses.Name = "txtTotEstExpenses"
        Me.txtTotEstExpenses.OutputFormat = resources.GetString("txtTotEstExpenses.OutputFormat")
        Me.txtTotEstExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstExpenses.SummaryGroup = "GroupHeader2"
        Me.txtTotEstExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstExpenses.Text = Nothing
        Me.txtTotEstExpenses.Top = 0!
        Me.txtTotEstExpenses.Width = 0.6041666!
        '
        'txtTotActHours
        '
        Me.txtTotActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActHours.DataField = "ActHours"
        Me.txtTotActHours.Height = 0.2!
        Me.txtTotActHours.Left = 4.625!
        Me.txtTotActHours.Name = "txtTotActHours"
        Me.txtTotActHours.OutputFormat = resources.GetString("txtTotActHours.OutputFormat")
        Me.txtTotActHours.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActHours.SummaryGroup = "GroupHeader2"
        Me.txtTotActHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActHours.Text = Nothing
        Me.txtTotActHours.Top = 0!
        Me.txtTotActHours.Width = 0.6041666!
        '
        'txtTotActLabor
        '
        Me.txtTotActLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActLabor.DataField = "ActualLabor"
        Me.txtTotActLabor.Height = 0.2!
        Me.txtTotActLabor.Left = 5.25!
        Me.txtTotActLabor.Name = "txtTotActLabor"
        Me.txtTotActLabor.OutputFormat = resources.GetString("txtTotActLabor.OutputFormat")
        Me.txtTotActLabor.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActLabor.SummaryGroup = "GroupHeader2"
        Me.txtTotActLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActLabor.Text = Nothing
        Me.txtTotActLabor.Top = 0!
        Me.txtTotActLabor.Width = 0.6041666!
        '
        'txtTotOpenPO
        '
        Me.txtTotOpenPO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotOpenPO.DataField = "OpenPOAmt"
        Me.txtTotOpenPO.Height = 0.2!
        Me.txtTotOpenPO.Left = 6!
        Me.txtTotOpenPO.Name = "txtTotOpenPO"
        Me.txtTotOpenPO.OutputFormat = resources.GetString("txtTotOpenPO.OutputFormat")
        Me.txtTotOpenPO.Style = "font-size: 7pt; text-align: right"
        Me.txtTotOpenPO.SummaryGroup = "GroupHeader2"
        Me.txtTotOpenPO.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotOpenPO.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotOpenPO.Text = Nothing
        Me.txtTotOpenPO.Top = 0!
        Me.txtTotOpenPO.Width = 0.6041666!
        '
        'txtTotActExpenses
        '
        Me.txtTotActExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActExpenses.Height = 0.2!
        Me.txtTotActExpenses.Left = 6.8125!
        Me.txtTotActExpenses.Name = "txtTotActExpenses"
        Me.txtTotActExpenses.OutputFormat = resources.GetString("txtTotActExpenses.OutputFormat")
        Me.txtTotActExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActExpenses.SummaryGroup = "GroupHeader2"
        Me.txtTotActExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActExpenses.Text = Nothing
        Me.txtTotActExpenses.Top = 0!
        Me.txtTotActExpenses.Width = 0.6041666!
        '
        'txtTotBilled
        '
        Me.txtTotBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotBilled.DataField = "AmountBilled"
        Me.txtTotBilled.Height = 0.2!
        Me.txtTotBilled.Left = 7.375!
        Me.txtTotBilled.Name = "txtTotBilled"
        Me.txtTotBilled.OutputFormat = resources.GetString("txtTotBilled.OutputFormat")
        Me.txtTotBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtTotBilled.SummaryGroup = "GroupHeader2"
        Me.txtTotBilled.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotBilled.Text = Nothing
        Me.txtTotBilled.Top = 0!
        Me.txtTotBilled.Width = 0.75!
        '
        'txtTotToBill
        '
        Me.txtTotToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotToBill.DataField = "AmountToBeBilled"
        Me.txtTotToBill.Height = 0.2!
        Me.txtTotToBill.Left = 8.125!
        Me.txtTotToBill.Name = "txtTotToBill"
        Me.txtTotToBill.OutputFormat = resources.GetString("txtTotToBill.OutputFormat")
        Me.txtTotToBill.Style = "font-size: 7pt; text-align: right"
        Me.txtTotToBill.SummaryGroup = "GroupHeader2"
        Me.txtTotToBill.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotToBill.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotToBill.Text = Nothing
        Me.txtTotToBill.Top = 0!
        Me.txtTotToBill.Width = 0.75!
        '
        'txtTotVariance
        '
        Me.txtTotVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotVariance.DataField = "AmountVariance"
        Me.txtTotVariance.Height = 0.2!
        Me.txtTotVariance.Left = 9!
        Me.txtTotVariance.Name = "txtTotVariance"
        Me.txtTotVariance.OutputFormat = resources.GetString("txtTotVariance.OutputFormat")
        Me.txtTotVariance.Style = "font-size: 7pt; text-align: right"
        Me.txtTotVariance.SummaryGroup = "GroupHeader2"
        Me.txtTotVariance.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotVariance.Text = Nothing
        Me.txtTotVariance.Top = 0!
        Me.txtTotVariance.Width = 0.75!
        '
        'rptBillingWorksheetTask
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpenPO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTaskName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPercComp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOpenPO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotOpenPO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

End Class
End Namespace
