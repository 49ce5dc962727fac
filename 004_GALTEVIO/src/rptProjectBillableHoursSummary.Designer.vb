<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptProjectBillableHoursSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	<Global.System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtHoursNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPctHrsNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPctHrsBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDtlBenchMark = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.lblGrandTotals = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.rfHoursBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.rfPctHrsBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.rfHoursNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.rfPctNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.rfTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblBillable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblNonBillable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotalHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActBillable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPctActBill = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActualNonBillable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPctActNonBillable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDesc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtDepartmentName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.gfHoursBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctHrsBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfHoursNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctNoNBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDeptTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFtBenchmarkg1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtFtBenchmarkg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5g2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDeptTotg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label8g2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label11g2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.gfHoursBillableg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctHrsBillableg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfHoursNonBillableg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctNoNBillableg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtFtBenchmarkg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5g3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDeptTotg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label8g3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label11g3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.gfHoursBillableg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctHrsBillableg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfHoursNonBillableg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfPctNoNBillableg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfTotalHoursg2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfTotalHoursg3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtHoursNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPctHrsNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPctHrsBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDtlBenchMark, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrandTotals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rfHoursBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rfPctHrsBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rfHoursNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rfPctNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rfTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPctActBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActualNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPctActNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDepartmentName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctHrsBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctNoNBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDeptTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFtBenchmarkg1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFtBenchmarkg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5g2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDeptTotg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8g2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11g2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursBillableg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctHrsBillableg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursNonBillableg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctNoNBillableg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFtBenchmarkg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5g3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDeptTotg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8g3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11g3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursBillableg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctHrsBillableg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfHoursNonBillableg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfPctNoNBillableg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfTotalHoursg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gfTotalHoursg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail1
        '
        Me.Detail1.CanShrink = True
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHoursNonBillable, Me.txtTotalHours, Me.txtPctHrsNonBillable, Me.txtUserName, Me.txtHoursBillable, Me.txtPctHrsBillable, Me.txtDtlBenchMark, Me.Label4, Me.Label7, Me.Label10})
        Me.Detail1.Height = 0.2908333!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtHoursNonBillable
        '
        Me.txtHoursNonBillable.DataField = "HrsNonBillable"
        Me.txtHoursNonBillable.Height = 0.12!
        Me.txtHoursNonBillable.Left = 4.799!
        Me.txtHoursNonBillable.Name = "txtHoursNonBillable"
        Me.txtHoursNonBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle"
        Me.txtHoursNonBillable.Tag = "detail"
        Me.txtHoursNonBillable.Text = Nothing
        Me.txtHoursNonBillable.Top = 0.16!
        Me.txtHoursNonBillable.Width = 1.142!
        '
        'txtTotalHours
        '
        Me.txtTotalHours.DataField = "HrsTotal"
        Me.txtTotalHours.Height = 0.12!
        Me.txtTotalHours.Left = 7.241!
        Me.txtTotalHours.Name = "txtTotalHours"
        Me.txtTotalHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle"
        Me.txtTotalHours.Tag = "detail"
        Me.txtTotalHours.Text = Nothing
        Me.txtTotalHours.Top = 0.16!
        Me.txtTotalHours.Width = 1.142!
        '
        'txtPctHrsNonBillable
        '
        Me.txtPctHrsNonBillable.DataField = "HrsPctNonBillable"
        Me.txtPctHrsNonBillable.Height = 0.12!
        Me.txtPctHrsNonBillable.Left = 5.941!
        Me.txtPctHrsNonBillable.Name = "txtPctHrsNonBillable"
        Me.txtPctHrsNonBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle"
        Me.txtPctHrsNonBillable.Tag = "detail"
        Me.txtPctHrsNonBillable.Text = Nothing
        Me.txtPctHrsNonBillable.Top = 0.16!
        Me.txtPctHrsNonBillable.Width = 0.8!
        '
        'txtUserName
        '
        Me.txtUserName.DataField = "UserName"
        Me.txtUserName.Height = 0.12!
        Me.txtUserName.Left = 0.141!
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Style = "font-size: 7pt; font-weight: normal; vertical-align: middle; ddo-char-set: 1"
        Me.txtUserName.Tag = "detail"
        Me.txtUserName.Text = Nothing
        Me.txtUserName.Top = 0.16!
        Me.txtUserName.Width = 1.716!
        '
        'txtHoursBillable
        '
        Me.txtHoursBillable.DataField = "HrsBillable"
        Me.txtHoursBillable.Height = 0.12!
        Me.txtHoursBillable.Left = 2.357!
        Me.txtHoursBillable.Name = "txtHoursBillable"
        Me.txtHoursBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle"
        Me.txtHoursBillable.Tag = "detail"
        Me.txtHoursBillable.Text = Nothing
        Me.txtHoursBillable.Top = 0.16!
        Me.txtHoursBillable.Width = 1.142!
        '
        'txtPctHrsBillable
        '
        Me.txtPctHrsBillable.DataField = "HrsPctBillable"
        Me.txtPctHrsBillable.Height = 0.12!
        Me.txtPctHrsBillable.Left = 3.499!
        Me.txtPctHrsBillable.Name = "txtPctHrsBillable"
        Me.txtPctHrsBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle"
        Me.txtPctHrsBillable.Tag = "detail"
        Me.txtPctHrsBillable.Text = Nothing
        Me.txtPctHrsBillable.Top = 0.16!
        Me.txtPctHrsBillable.Width = 0.8!
        '
        'txtDtlBenchMark
        '
        Me.txtDtlBenchMark.CanShrink = True
        Me.txtDtlBenchMark.DataField = ""
        Me.txtDtlBenchMark.DistinctField = ""
        Me.txtDtlBenchMark.Height = 0.16!
        Me.txtDtlBenchMark.Left = 0.141!
        Me.txtDtlBenchMark.Name = "txtDtlBenchMark"
        Me.txtDtlBenchMark.Style = "background-color: Silver; color: Black; font-size: 7pt; font-weight: bold; text-" &
    "align: center; vertical-align: middle"
        Me.txtDtlBenchMark.SummaryGroup = ""
        Me.txtDtlBenchMark.Tag = "detail"
        Me.txtDtlBenchMark.Text = "85% Benchmark"
        Me.txtDtlBenchMark.Top = 0.0!
        Me.txtDtlBenchMark.Width = 8.242001!
        '
        'Label4
        '
        Me.Label4.Height = 0.12!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 4.299!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label4.Tag = ""
        Me.Label4.Text = ""
        Me.Label4.Top = 0.16!
        Me.Label4.Width = 0.5!
        '
        'Label7
        '
        Me.Label7.Height = 0.12!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 1.857!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label7.Tag = ""
        Me.Label7.Text = ""
        Me.Label7.Top = 0.16!
        Me.Label7.Width = 0.5!
        '
        'Label10
        '
        Me.Label10.Height = 0.12!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 6.741!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label10.Tag = ""
        Me.Label10.Text = ""
        Me.Label10.Top = 0.16!
        Me.Label10.Width = 0.5!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblGrandTotals, Me.rfHoursBillable, Me.rfPctHrsBillable, Me.rfHoursNonBillable, Me.rfPctNonBillable, Me.rfTotalHours, Me.Label6, Me.Label9, Me.Label12})
        Me.ReportFooter.Height = 0.9166667!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'lblGrandTotals
        '
        Me.lblGrandTotals.Height = 0.16!
        Me.lblGrandTotals.HyperLink = Nothing
        Me.lblGrandTotals.Left = 0.141!
        Me.lblGrandTotals.Name = "lblGrandTotals"
        Me.lblGrandTotals.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: left; ve" &
    "rtical-align: middle; ddo-char-set: 1"
        Me.lblGrandTotals.Tag = ""
        Me.lblGrandTotals.Text = "Grand Totals"
        Me.lblGrandTotals.Top = 0.096!
        Me.lblGrandTotals.Width = 1.716!
        '
        'rfHoursBillable
        '
        Me.rfHoursBillable.DataField = "HrsBillable"
        Me.rfHoursBillable.Height = 0.16!
        Me.rfHoursBillable.Left = 2.357!
        Me.rfHoursBillable.Name = "rfHoursBillable"
        Me.rfHoursBillable.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: right; v" &
    "ertical-align: middle"
        Me.rfHoursBillable.SummaryGroup = "ghDept"
        Me.rfHoursBillable.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.rfHoursBillable.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.rfHoursBillable.Tag = ""
        Me.rfHoursBillable.Text = Nothing
        Me.rfHoursBillable.Top = 0.096!
        Me.rfHoursBillable.Width = 1.142!
        '
        'rfPctHrsBillable
        '
        Me.rfPctHrsBillable.Height = 0.16!
        Me.rfPctHrsBillable.Left = 3.499!
        Me.rfPctHrsBillable.Name = "rfPctHrsBillable"
        Me.rfPctHrsBillable.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: right; v" &
    "ertical-align: middle"
        Me.rfPctHrsBillable.Tag = ""
        Me.rfPctHrsBillable.Text = Nothing
        Me.rfPctHrsBillable.Top = 0.096!
        Me.rfPctHrsBillable.Width = 0.8!
        '
        'rfHoursNonBillable
        '
        Me.rfHoursNonBillable.DataField = "HrsNonBillable"
        Me.rfHoursNonBillable.Height = 0.16!
        Me.rfHoursNonBillable.Left = 4.799!
        Me.rfHoursNonBillable.Name = "rfHoursNonBillable"
        Me.rfHoursNonBillable.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: right; v" &
    "ertical-align: middle"
        Me.rfHoursNonBillable.SummaryGroup = "ghDept"
        Me.rfHoursNonBillable.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.rfHoursNonBillable.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.rfHoursNonBillable.Tag = ""
        Me.rfHoursNonBillable.Text = Nothing
        Me.rfHoursNonBillable.Top = 0.096!
        Me.rfHoursNonBillable.Width = 1.142!
        '
        'rfPctNonBillable
        '
        Me.rfPctNonBillable.Height = 0.16!
        Me.rfPctNonBillable.Left = 5.941!
        Me.rfPctNonBillable.Name = "rfPctNonBillable"
        Me.rfPctNonBillable.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: right; v" &
    "ertical-align: middle"
        Me.rfPctNonBillable.Tag = ""
        Me.rfPctNonBillable.Text = Nothing
        Me.rfPctNonBillable.Top = 0.096!
        Me.rfPctNonBillable.Width = 0.8!
        '
        'rfTotalHours
        '
        Me.rfTotalHours.DataField = "HrsTotal"
        Me.rfTotalHours.Height = 0.16!
        Me.rfTotalHours.Left = 7.241!
        Me.rfTotalHours.Name = "rfTotalHours"
        Me.rfTotalHours.Style = "background-color: Silver; font-size: 7pt; font-weight: bold; text-align: right; v" &
    "ertical-align: middle"
        Me.rfTotalHours.SummaryGroup = "ghDept"
        Me.rfTotalHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.rfTotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.rfTotalHours.Tag = ""
        Me.rfTotalHours.Text = Nothing
        Me.rfTotalHours.Top = 0.096!
        Me.rfTotalHours.Width = 1.142!
        '
        'Label6
        '
        Me.Label6.Height = 0.16!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 4.299!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label6.Tag = ""
        Me.Label6.Text = ""
        Me.Label6.Top = 0.096!
        Me.Label6.Width = 0.5!
        '
        'Label9
        '
        Me.Label9.Height = 0.16!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 1.857!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label9.Tag = ""
        Me.Label9.Text = ""
        Me.Label9.Top = 0.096!
        Me.Label9.Width = 0.5!
        '
        'Label12
        '
        Me.Label12.Height = 0.16!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 6.741!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label12.Tag = ""
        Me.Label12.Text = ""
        Me.Label12.Top = 0.096!
        Me.Label12.Width = 0.5!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblBillable, Me.lblNonBillable, Me.lblTotalHours, Me.lblActBillable, Me.lblPctActBill, Me.lblActualNonBillable, Me.lblPctActNonBillable, Me.lblDesc, Me.Label1, Me.Label2, Me.Label3})
        Me.PageHeader.Height = 0.4416665!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblBillable
        '
        Me.lblBillable.Height = 0.16!
        Me.lblBillable.HyperLink = Nothing
        Me.lblBillable.Left = 2.357!
        Me.lblBillable.Name = "lblBillable"
        Me.lblBillable.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.lblBillable.Tag = "heading"
        Me.lblBillable.Text = "Billable"
        Me.lblBillable.Top = 0.0!
        Me.lblBillable.Width = 1.942!
        '
        'lblNonBillable
        '
        Me.lblNonBillable.Height = 0.16!
        Me.lblNonBillable.HyperLink = Nothing
        Me.lblNonBillable.Left = 4.799!
        Me.lblNonBillable.Name = "lblNonBillable"
        Me.lblNonBillable.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.lblNonBillable.Tag = "heading"
        Me.lblNonBillable.Text = "Non Billable"
        Me.lblNonBillable.Top = 0.0!
        Me.lblNonBillable.Width = 1.942!
        '
        'lblTotalHours
        '
        Me.lblTotalHours.Height = 0.181!
        Me.lblTotalHours.HyperLink = Nothing
        Me.lblTotalHours.Left = 7.241!
        Me.lblTotalHours.Name = "lblTotalHours"
        Me.lblTotalHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.lblTotalHours.Tag = "heading"
        Me.lblTotalHours.Text = "Total Hours"
        Me.lblTotalHours.Top = 0.216!
        Me.lblTotalHours.Width = 1.142!
        '
        'lblActBillable
        '
        Me.lblActBillable.Height = 0.181!
        Me.lblActBillable.HyperLink = Nothing
        Me.lblActBillable.Left = 2.357!
        Me.lblActBillable.Name = "lblActBillable"
        Me.lblActBillable.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.lblActBillable.Tag = "heading"
        Me.lblActBillable.Text = "Actual"
        Me.lblActBillable.Top = 0.216!
        Me.lblActBillable.Width = 1.142!
        '
        'lblPctActBill
        '
        Me.lblPctActBill.Height = 0.181!
        Me.lblPctActBill.HyperLink = Nothing
        Me.lblPctActBill.Left = 3.499!
        Me.lblPctActBill.Name = "lblPctActBill"
        Me.lblPctActBill.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.lblPctActBill.Tag = "heading"
        Me.lblPctActBill.Text = "% of Total"
        Me.lblPctActBill.Top = 0.216!
        Me.lblPctActBill.Width = 0.8!
        '
        'lblActualNonBillable
        '
        Me.lblActualNonBillable.Height = 0.181!
        Me.lblActualNonBillable.HyperLink = Nothing
        Me.lblActualNonBillable.Left = 4.799!
        Me.lblActualNonBillable.Name = "lblActualNonBillable"
        Me.lblActualNonBillable.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: top"
        Me.lblActualNonBillable.Tag = "heading"
        Me.lblActualNonBillable.Text = "Actual"
        Me.lblActualNonBillable.Top = 0.216!
        Me.lblActualNonBillable.Width = 1.142!
        '
        'lblPctActNonBillable
        '
        Me.lblPctActNonBillable.Height = 0.181!
        Me.lblPctActNonBillable.HyperLink = Nothing
        Me.lblPctActNonBillable.Left = 5.941!
        Me.lblPctActNonBillable.Name = "lblPctActNonBillable"
        Me.lblPctActNonBillable.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: top; ddo-" &
    "font-vertical: none"
        Me.lblPctActNonBillable.Tag = "heading"
        Me.lblPctActNonBillable.Text = "% of Total"
        Me.lblPctActNonBillable.Top = 0.216!
        Me.lblPctActNonBillable.Width = 0.8!
        '
        'lblDesc
        '
        Me.lblDesc.Height = 0.181!
        Me.lblDesc.Left = 0.141!
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Style = "font-size: 7pt; font-weight: bold; vertical-align: top"
        Me.lblDesc.Tag = "heading"
        Me.lblDesc.Text = "Person"
        Me.lblDesc.Top = 0.216!
        Me.lblDesc.Width = 1.716!
        '
        'Label1
        '
        Me.Label1.Height = 0.181!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 6.741!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label1.Tag = "heading"
        Me.Label1.Text = ""
        Me.Label1.Top = 0.216!
        Me.Label1.Width = 0.5!
        '
        'Label2
        '
        Me.Label2.Height = 0.181!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.299!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label2.Tag = "heading"
        Me.Label2.Text = ""
        Me.Label2.Top = 0.216!
        Me.Label2.Width = 0.5!
        '
        'Label3
        '
        Me.Label3.Height = 0.181!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 1.857!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = ""
        Me.Label3.Top = 0.216!
        Me.Label3.Width = 0.5!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.02499998!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDepartmentName})
        Me.GroupHeader1.DataField = "DepartmentKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.GroupHeader1.Height = 0.1666667!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtDepartmentName
        '
        Me.txtDepartmentName.DataField = "DepartmentName"
        Me.txtDepartmentName.Height = 0.16!
        Me.txtDepartmentName.Left = 0.141!
        Me.txtDepartmentName.Name = "txtDepartmentName"
        Me.txtDepartmentName.Style = "font-family: Arial; font-size: 7pt; font-weight: bold; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtDepartmentName.Text = Nothing
        Me.txtDepartmentName.Top = 1.490116E-08!
        Me.txtDepartmentName.Width = 1.716!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.GroupHeader2.Height = 0.1666667!
        Me.GroupHeader2.KeepTogether = True
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupHeader3
        '
        Me.GroupHeader3.CanShrink = True
        Me.GroupHeader3.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.GroupHeader3.Height = 0.1666667!
        Me.GroupHeader3.KeepTogether = True
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.CanShrink = True
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.gfHoursBillable, Me.gfPctHrsBillable, Me.gfHoursNonBillable, Me.gfPctNoNBillable, Me.gfTotalHours, Me.txtDeptTot, Me.txtFtBenchmarkg1, Me.Label5, Me.Label8, Me.Label11})
        Me.GroupFooter1.Height = 0.408!
        Me.GroupFooter1.KeepTogether = True
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'gfHoursBillable
        '
        Me.gfHoursBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillable.CanShrink = True
        Me.gfHoursBillable.DataField = "HrsBillable"
        Me.gfHoursBillable.Height = 0.16!
        Me.gfHoursBillable.Left = 2.357!
        Me.gfHoursBillable.Name = "gfHoursBillable"
        Me.gfHoursBillable.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.gfHoursBillable.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursBillable.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursBillable.Text = Nothing
        Me.gfHoursBillable.Top = 0.23!
        Me.gfHoursBillable.Width = 1.142!
        '
        'gfPctHrsBillable
        '
        Me.gfPctHrsBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillable.CanShrink = True
        Me.gfPctHrsBillable.Height = 0.16!
        Me.gfPctHrsBillable.Left = 3.499!
        Me.gfPctHrsBillable.Name = "gfPctHrsBillable"
        Me.gfPctHrsBillable.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.gfPctHrsBillable.Text = Nothing
        Me.gfPctHrsBillable.Top = 0.23!
        Me.gfPctHrsBillable.Width = 0.8!
        '
        'gfHoursNonBillable
        '
        Me.gfHoursNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillable.CanShrink = True
        Me.gfHoursNonBillable.DataField = "HrsNonBillable"
        Me.gfHoursNonBillable.Height = 0.16!
        Me.gfHoursNonBillable.Left = 4.799!
        Me.gfHoursNonBillable.Name = "gfHoursNonBillable"
        Me.gfHoursNonBillable.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.gfHoursNonBillable.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursNonBillable.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursNonBillable.Text = Nothing
        Me.gfHoursNonBillable.Top = 0.23!
        Me.gfHoursNonBillable.Width = 1.142!
        '
        'gfPctNoNBillable
        '
        Me.gfPctNoNBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillable.CanShrink = True
        Me.gfPctNoNBillable.Height = 0.16!
        Me.gfPctNoNBillable.Left = 5.941!
        Me.gfPctNoNBillable.Name = "gfPctNoNBillable"
        Me.gfPctNoNBillable.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.gfPctNoNBillable.Text = Nothing
        Me.gfPctNoNBillable.Top = 0.23!
        Me.gfPctNoNBillable.Width = 0.8!
        '
        'gfTotalHours
        '
        Me.gfTotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHours.CanShrink = True
        Me.gfTotalHours.DataField = "HrsTotal"
        Me.gfTotalHours.Height = 0.16!
        Me.gfTotalHours.Left = 7.241!
        Me.gfTotalHours.Name = "gfTotalHours"
        Me.gfTotalHours.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.gfTotalHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfTotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfTotalHours.Text = Nothing
        Me.gfTotalHours.Top = 0.23!
        Me.gfTotalHours.Width = 1.142!
        '
        'txtDeptTot
        '
        Me.txtDeptTot.CanShrink = True
        Me.txtDeptTot.DataField = "=""Total "" + DepartmentName"
        Me.txtDeptTot.Height = 0.16!
        Me.txtDeptTot.Left = 0.141!
        Me.txtDeptTot.Name = "txtDeptTot"
        Me.txtDeptTot.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.txtDeptTot.Text = Nothing
        Me.txtDeptTot.Top = 0.23!
        Me.txtDeptTot.Width = 1.716!
        '
        'txtFtBenchmarkg1
        '
        Me.txtFtBenchmarkg1.CanShrink = True
        Me.txtFtBenchmarkg1.DataField = ""
        Me.txtFtBenchmarkg1.DistinctField = ""
        Me.txtFtBenchmarkg1.Height = 0.16!
        Me.txtFtBenchmarkg1.Left = 0.141!
        Me.txtFtBenchmarkg1.Name = "txtFtBenchmarkg1"
        Me.txtFtBenchmarkg1.Style = "background-color: Silver; color: Black; font-size: 7pt; font-weight: bold; text-" &
    "align: center; vertical-align: middle"
        Me.txtFtBenchmarkg1.SummaryGroup = ""
        Me.txtFtBenchmarkg1.Tag = "detail"
        Me.txtFtBenchmarkg1.Text = "85% Benchmark"
        Me.txtFtBenchmarkg1.Top = 0.0!
        Me.txtFtBenchmarkg1.Width = 8.242001!
        '
        'Label5
        '
        Me.Label5.Height = 0.16!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 4.299!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label5.Tag = "heading"
        Me.Label5.Text = ""
        Me.Label5.Top = 0.23!
        Me.Label5.Width = 0.5!
        '
        'Label8
        '
        Me.Label8.Height = 0.16!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 1.857!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = ""
        Me.Label8.Top = 0.23!
        Me.Label8.Width = 0.5!
        '
        'Label11
        '
        Me.Label11.Height = 0.16!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 6.741!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.Label11.Tag = "heading"
        Me.Label11.Text = ""
        Me.Label11.Top = 0.23!
        Me.Label11.Width = 0.5!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFtBenchmarkg2, Me.Label5g2, Me.txtDeptTotg2, Me.Label8g2, Me.Label11g2, Me.gfHoursBillableg2, Me.gfPctHrsBillableg2, Me.gfHoursNonBillableg2, Me.gfPctNoNBillableg2, Me.gfTotalHoursg2})
        Me.GroupFooter2.Height = 0.408!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtFtBenchmarkg2
        '
        Me.txtFtBenchmarkg2.CanShrink = True
        Me.txtFtBenchmarkg2.DataField = ""
        Me.txtFtBenchmarkg2.DistinctField = ""
        Me.txtFtBenchmarkg2.Height = 0.16!
        Me.txtFtBenchmarkg2.Left = 0.141!
        Me.txtFtBenchmarkg2.Name = "txtFtBenchmarkg2"
        Me.txtFtBenchmarkg2.Style = "background-color: Silver; color: Black; font-size: 7pt; font-weight: bold; text-" &
    "align: center; vertical-align: middle"
        Me.txtFtBenchmarkg2.SummaryGroup = ""
        Me.txtFtBenchmarkg2.Tag = "detail"
        Me.txtFtBenchmarkg2.Text = "85% Benchmark"
        Me.txtFtBenchmarkg2.Top = 0.0!
        Me.txtFtBenchmarkg2.Width = 8.242001!
        '
        'Label5g2
        '
        Me.Label5g2.DataField = ""
        Me.Label5g2.Height = 0.16!
        Me.Label5g2.HyperLink = Nothing
        Me.Label5g2.Left = 4.299!
        Me.Label5g2.Name = "Label5g2"
        Me.Label5g2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label5g2.Tag = "heading"
        Me.Label5g2.Text = ""
        Me.Label5g2.Top = 0.23!
        Me.Label5g2.Width = 0.5!
        '
        'txtDeptTotg2
        '
        Me.txtDeptTotg2.CanShrink = True
        Me.txtDeptTotg2.DataField = "=""Total "" + DepartmentName"
        Me.txtDeptTotg2.DistinctField = ""
        Me.txtDeptTotg2.Height = 0.16!
        Me.txtDeptTotg2.Left = 0.141!
        Me.txtDeptTotg2.Name = "txtDeptTotg2"
        Me.txtDeptTotg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtDeptTotg2.SummaryGroup = "ghDept"
        Me.txtDeptTotg2.Text = Nothing
        Me.txtDeptTotg2.Top = 0.23!
        Me.txtDeptTotg2.Width = 1.716!
        '
        'Label8g2
        '
        Me.Label8g2.DataField = ""
        Me.Label8g2.Height = 0.16!
        Me.Label8g2.HyperLink = Nothing
        Me.Label8g2.Left = 1.857!
        Me.Label8g2.Name = "Label8g2"
        Me.Label8g2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label8g2.Tag = "heading"
        Me.Label8g2.Text = ""
        Me.Label8g2.Top = 0.23!
        Me.Label8g2.Width = 0.5!
        '
        'Label11g2
        '
        Me.Label11g2.DataField = ""
        Me.Label11g2.Height = 0.16!
        Me.Label11g2.HyperLink = Nothing
        Me.Label11g2.Left = 6.741!
        Me.Label11g2.Name = "Label11g2"
        Me.Label11g2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label11g2.Tag = "heading"
        Me.Label11g2.Text = ""
        Me.Label11g2.Top = 0.23!
        Me.Label11g2.Width = 0.5!
        '
        'gfHoursBillableg2
        '
        Me.gfHoursBillableg2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillableg2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillableg2.CanShrink = True
        Me.gfHoursBillableg2.DataField = "HrsBillable"
        Me.gfHoursBillableg2.DistinctField = ""
        Me.gfHoursBillableg2.Height = 0.16!
        Me.gfHoursBillableg2.Left = 2.357!
        Me.gfHoursBillableg2.Name = "gfHoursBillableg2"
        Me.gfHoursBillableg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfHoursBillableg2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursBillableg2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursBillableg2.Text = Nothing
        Me.gfHoursBillableg2.Top = 0.23!
        Me.gfHoursBillableg2.Width = 1.142!
        '
        'gfPctHrsBillableg2
        '
        Me.gfPctHrsBillableg2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillableg2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillableg2.CanShrink = True
        Me.gfPctHrsBillableg2.DataField = ""
        Me.gfPctHrsBillableg2.DistinctField = ""
        Me.gfPctHrsBillableg2.Height = 0.16!
        Me.gfPctHrsBillableg2.Left = 3.499!
        Me.gfPctHrsBillableg2.Name = "gfPctHrsBillableg2"
        Me.gfPctHrsBillableg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfPctHrsBillableg2.SummaryGroup = ""
        Me.gfPctHrsBillableg2.Text = Nothing
        Me.gfPctHrsBillableg2.Top = 0.23!
        Me.gfPctHrsBillableg2.Width = 0.8!
        '
        'gfHoursNonBillableg2
        '
        Me.gfHoursNonBillableg2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillableg2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillableg2.CanShrink = True
        Me.gfHoursNonBillableg2.DataField = "HrsNonBillable"
        Me.gfHoursNonBillableg2.DistinctField = ""
        Me.gfHoursNonBillableg2.Height = 0.16!
        Me.gfHoursNonBillableg2.Left = 4.799!
        Me.gfHoursNonBillableg2.Name = "gfHoursNonBillableg2"
        Me.gfHoursNonBillableg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfHoursNonBillableg2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursNonBillableg2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursNonBillableg2.Text = Nothing
        Me.gfHoursNonBillableg2.Top = 0.23!
        Me.gfHoursNonBillableg2.Width = 1.142!
        '
        'gfPctNoNBillableg2
        '
        Me.gfPctNoNBillableg2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillableg2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillableg2.CanShrink = True
        Me.gfPctNoNBillableg2.DataField = ""
        Me.gfPctNoNBillableg2.DistinctField = ""
        Me.gfPctNoNBillableg2.Height = 0.16!
        Me.gfPctNoNBillableg2.Left = 5.941!
        Me.gfPctNoNBillableg2.Name = "gfPctNoNBillableg2"
        Me.gfPctNoNBillableg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfPctNoNBillableg2.SummaryGroup = ""
        Me.gfPctNoNBillableg2.Text = Nothing
        Me.gfPctNoNBillableg2.Top = 0.23!
        Me.gfPctNoNBillableg2.Width = 0.8!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFtBenchmarkg3, Me.Label5g3, Me.txtDeptTotg3, Me.Label8g3, Me.Label11g3, Me.gfHoursBillableg3, Me.gfPctHrsBillableg3, Me.gfHoursNonBillableg3, Me.gfPctNoNBillableg3, Me.gfTotalHoursg3})
        Me.GroupFooter3.Height = 0.408!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'txtFtBenchmarkg3
        '
        Me.txtFtBenchmarkg3.CanShrink = True
        Me.txtFtBenchmarkg3.DataField = ""
        Me.txtFtBenchmarkg3.DistinctField = ""
        Me.txtFtBenchmarkg3.Height = 0.16!
        Me.txtFtBenchmarkg3.Left = 0.125!
        Me.txtFtBenchmarkg3.Name = "txtFtBenchmarkg3"
        Me.txtFtBenchmarkg3.Style = "background-color: Silver; color: Black; font-size: 7pt; font-weight: bold; text-" &
    "align: center; vertical-align: middle"
        Me.txtFtBenchmarkg3.SummaryGroup = ""
        Me.txtFtBenchmarkg3.Tag = "detail"
        Me.txtFtBenchmarkg3.Text = "85% Benchmark"
        Me.txtFtBenchmarkg3.Top = 0.0!
        Me.txtFtBenchmarkg3.Width = 8.242001!
        '
        'Label5g3
        '
        Me.Label5g3.DataField = ""
        Me.Label5g3.Height = 0.16!
        Me.Label5g3.HyperLink = Nothing
        Me.Label5g3.Left = 4.299!
        Me.Label5g3.Name = "Label5g3"
        Me.Label5g3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label5g3.Tag = "heading"
        Me.Label5g3.Text = ""
        Me.Label5g3.Top = 0.23!
        Me.Label5g3.Width = 0.5!
        '
        'txtDeptTotg3
        '
        Me.txtDeptTotg3.CanShrink = True
        Me.txtDeptTotg3.DataField = "=""Total "" + DepartmentName"
        Me.txtDeptTotg3.DistinctField = ""
        Me.txtDeptTotg3.Height = 0.16!
        Me.txtDeptTotg3.Left = 0.141!
        Me.txtDeptTotg3.Name = "txtDeptTotg3"
        Me.txtDeptTotg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtDeptTotg3.Text = Nothing
        Me.txtDeptTotg3.Top = 0.23!
        Me.txtDeptTotg3.Width = 1.716!
        '
        'Label8g3
        '
        Me.Label8g3.DataField = ""
        Me.Label8g3.Height = 0.16!
        Me.Label8g3.HyperLink = Nothing
        Me.Label8g3.Left = 1.857!
        Me.Label8g3.Name = "Label8g3"
        Me.Label8g3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label8g3.Tag = "heading"
        Me.Label8g3.Text = ""
        Me.Label8g3.Top = 0.23!
        Me.Label8g3.Width = 0.5!
        '
        'Label11g3
        '
        Me.Label11g3.DataField = ""
        Me.Label11g3.Height = 0.16!
        Me.Label11g3.HyperLink = Nothing
        Me.Label11g3.Left = 6.741!
        Me.Label11g3.Name = "Label11g3"
        Me.Label11g3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle"
        Me.Label11g3.Tag = "heading"
        Me.Label11g3.Text = ""
        Me.Label11g3.Top = 0.23!
        Me.Label11g3.Width = 0.5!
        '
        'gfHoursBillableg3
        '
        Me.gfHoursBillableg3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillableg3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursBillableg3.CanShrink = True
        Me.gfHoursBillableg3.DataField = "HrsBillable"
        Me.gfHoursBillableg3.DistinctField = ""
        Me.gfHoursBillableg3.Height = 0.16!
        Me.gfHoursBillableg3.Left = 2.357!
        Me.gfHoursBillableg3.Name = "gfHoursBillableg3"
        Me.gfHoursBillableg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfHoursBillableg3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursBillableg3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursBillableg3.Text = Nothing
        Me.gfHoursBillableg3.Top = 0.23!
        Me.gfHoursBillableg3.Width = 1.142!
        '
        'gfPctHrsBillableg3
        '
        Me.gfPctHrsBillableg3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillableg3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctHrsBillableg3.CanShrink = True
        Me.gfPctHrsBillableg3.DataField = ""
        Me.gfPctHrsBillableg3.DistinctField = ""
        Me.gfPctHrsBillableg3.Height = 0.16!
        Me.gfPctHrsBillableg3.Left = 3.499!
        Me.gfPctHrsBillableg3.Name = "gfPctHrsBillableg3"
        Me.gfPctHrsBillableg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfPctHrsBillableg3.SummaryGroup = ""
        Me.gfPctHrsBillableg3.Text = Nothing
        Me.gfPctHrsBillableg3.Top = 0.23!
        Me.gfPctHrsBillableg3.Width = 0.8!
        '
        'gfHoursNonBillableg3
        '
        Me.gfHoursNonBillableg3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillableg3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfHoursNonBillableg3.CanShrink = True
        Me.gfHoursNonBillableg3.DataField = "HrsNonBillable"
        Me.gfHoursNonBillableg3.DistinctField = ""
        Me.gfHoursNonBillableg3.Height = 0.16!
        Me.gfHoursNonBillableg3.Left = 4.799!
        Me.gfHoursNonBillableg3.Name = "gfHoursNonBillableg3"
        Me.gfHoursNonBillableg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfHoursNonBillableg3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfHoursNonBillableg3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfHoursNonBillableg3.Text = Nothing
        Me.gfHoursNonBillableg3.Top = 0.23!
        Me.gfHoursNonBillableg3.Width = 1.142!
        '
        'gfPctNoNBillableg3
        '
        Me.gfPctNoNBillableg3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillableg3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfPctNoNBillableg3.CanShrink = True
        Me.gfPctNoNBillableg3.DataField = ""
        Me.gfPctNoNBillableg3.DistinctField = ""
        Me.gfPctNoNBillableg3.Height = 0.16!
        Me.gfPctNoNBillableg3.Left = 5.941!
        Me.gfPctNoNBillableg3.Name = "gfPctNoNBillableg3"
        Me.gfPctNoNBillableg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfPctNoNBillableg3.SummaryGroup = ""
        Me.gfPctNoNBillableg3.Text = Nothing
        Me.gfPctNoNBillableg3.Top = 0.23!
        Me.gfPctNoNBillableg3.Width = 0.8!
        '
        'gfTotalHoursg2
        '
        Me.gfTotalHoursg2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHoursg2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHoursg2.CanShrink = True
        Me.gfTotalHoursg2.DataField = "HrsTotal"
        Me.gfTotalHoursg2.DistinctField = ""
        Me.gfTotalHoursg2.Height = 0.16!
        Me.gfTotalHoursg2.Left = 7.225!
        Me.gfTotalHoursg2.Name = "gfTotalHoursg2"
        Me.gfTotalHoursg2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfTotalHoursg2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfTotalHoursg2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfTotalHoursg2.Text = Nothing
        Me.gfTotalHoursg2.Top = 0.23!
        Me.gfTotalHoursg2.Width = 1.142!
        '
        'gfTotalHoursg3
        '
        Me.gfTotalHoursg3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHoursg3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gfTotalHoursg3.CanShrink = True
        Me.gfTotalHoursg3.DataField = "HrsTotal"
        Me.gfTotalHoursg3.DistinctField = ""
        Me.gfTotalHoursg3.Height = 0.16!
        Me.gfTotalHoursg3.Left = 7.225!
        Me.gfTotalHoursg3.Name = "gfTotalHoursg3"
        Me.gfTotalHoursg3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle"
        Me.gfTotalHoursg3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.gfTotalHoursg3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.gfTotalHoursg3.Text = Nothing
        Me.gfTotalHoursg3.Top = 0.23!
        Me.gfTotalHoursg3.Width = 1.142!
        '
        'rptProjectBillableHoursSummary
        '
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.491336!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: nor" &
            "mal; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtHoursNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPctHrsNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPctHrsBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDtlBenchMark, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrandTotals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rfHoursBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rfPctHrsBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rfHoursNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rfPctNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rfTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPctActBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActualNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPctActNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDepartmentName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctHrsBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctNoNBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDeptTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFtBenchmarkg1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFtBenchmarkg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5g2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDeptTotg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8g2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11g2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursBillableg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctHrsBillableg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursNonBillableg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctNoNBillableg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFtBenchmarkg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5g3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDeptTotg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8g3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11g3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursBillableg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctHrsBillableg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfHoursNonBillableg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfPctNoNBillableg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfTotalHoursg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gfTotalHoursg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
	Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents lblBillable As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblNonBillable As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTotalHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblActBillable As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPctActBill As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblActualNonBillable As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPctActNonBillable As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents txtDepartmentName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPctHrsNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfHoursBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctHrsBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfHoursNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctNoNBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblGrandTotals As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents rfHoursBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rfPctHrsBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rfHoursNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rfPctNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents rfTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDeptTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPctHrsBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFtBenchmarkg1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDtlBenchMark As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblDesc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents ghDept As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents gfDept As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtFtBenchmarkg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFtBenchmarkg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label5g2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5g3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtDeptTotg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDeptTotg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label8g2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8g3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label11g2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label11g3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents gfHoursBillableg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctHrsBillableg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfHoursBillableg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctHrsBillableg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfHoursNonBillableg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfHoursNonBillableg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctNoNBillableg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfPctNoNBillableg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfTotalHoursg2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents gfTotalHoursg3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
