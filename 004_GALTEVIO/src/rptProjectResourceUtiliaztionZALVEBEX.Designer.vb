<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptProjectResourceUtiliaztionZALVEBEX
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public GroupingField As String = ""

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    'NOTE: The following procedure is required by the designer
    'It can be modified using the designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptProjectResourceUtiliaztionZALVEBEX))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblGroupingField = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblResource = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBasisHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBillablePct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPitchHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPitchPct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBillableHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblInternalHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblInternalPct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblGAHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblGAPct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTrainingHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTrainingPct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotalPct = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtGroupingField = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtResource = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBasisHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillablePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtBasisHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillablePctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchPctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalPctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAPctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingPctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalPctGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtBasisHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillablePctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPitchPctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInternalPctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGAPctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTrainingPctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalPctST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubtotalLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHoursGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGrandTotalLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.lblGroupingField, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblResource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBasisHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBillablePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPitchHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPitchPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInternalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInternalPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGAHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGAPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTrainingHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTrainingPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupingField, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtResource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBasisHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillablePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBasisHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillablePctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchPctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalPctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAPctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingPctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalPctGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBasisHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillablePctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPitchPctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInternalPctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGAPctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrainingPctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalPctST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubtotalLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHoursGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrandTotalLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblGroupingField, Me.lblResource, Me.lblBasisHours, Me.lblBillablePct, Me.lblPitchHours, Me.lblPitchPct, Me.lblBillableHours, Me.lblInternalHours, Me.lblInternalPct, Me.lblGAHours, Me.lblGAPct, Me.lblTrainingHours, Me.lblTrainingPct, Me.lblTotalPct})
        Me.PageHeader1.Height = 0.49!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'lblGroupingField
        '
        Me.lblGroupingField.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGroupingField.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGroupingField.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGroupingField.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGroupingField.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGroupingField.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGroupingField.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGroupingField.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGroupingField.Height = 0.3!
        Me.lblGroupingField.HyperLink = Nothing
        Me.lblGroupingField.Left = 0.004000001!
        Me.lblGroupingField.Name = "lblGroupingField"
        Me.lblGroupingField.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblGroupingField.Text = "Resource Title"
        Me.lblGroupingField.Top = 0.2!
        Me.lblGroupingField.Width = 1.22!
        '
        'lblResource
        '
        Me.lblResource.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblResource.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblResource.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblResource.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblResource.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblResource.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblResource.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblResource.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblResource.Height = 0.3!
        Me.lblResource.HyperLink = Nothing
        Me.lblResource.Left = 1.224!
        Me.lblResource.Name = "lblResource"
        Me.lblResource.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblResource.Text = "Resource"
        Me.lblResource.Top = 0.2!
        Me.lblResource.Width = 1.11!
        '
        'lblBasisHours
        '
        Me.lblBasisHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBasisHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBasisHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBasisHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBasisHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBasisHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBasisHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBasisHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBasisHours.Height = 0.3!
        Me.lblBasisHours.HyperLink = Nothing
        Me.lblBasisHours.Left = 2.334!
        Me.lblBasisHours.Name = "lblBasisHours"
        Me.lblBasisHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblBasisHours.Text = "Utilization Basis Hours"
        Me.lblBasisHours.Top = 0.2!
        Me.lblBasisHours.Width = 0.7000002!
        '
        'lblBillablePct
        '
        Me.lblBillablePct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillablePct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillablePct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillablePct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillablePct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillablePct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillablePct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillablePct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillablePct.Height = 0.3!
        Me.lblBillablePct.HyperLink = Nothing
        Me.lblBillablePct.Left = 3.684!
        Me.lblBillablePct.Name = "lblBillablePct"
        Me.lblBillablePct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblBillablePct.Text = "Billable Pct"
        Me.lblBillablePct.Top = 0.2!
        Me.lblBillablePct.Width = 0.65!
        '
        'lblPitchHours
        '
        Me.lblPitchHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchHours.Height = 0.3!
        Me.lblPitchHours.HyperLink = Nothing
        Me.lblPitchHours.Left = 4.334007!
        Me.lblPitchHours.Name = "lblPitchHours"
        Me.lblPitchHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblPitchHours.Text = "Pitch Hours"
        Me.lblPitchHours.Top = 0.2!
        Me.lblPitchHours.Width = 0.65!
        '
        'lblPitchPct
        '
        Me.lblPitchPct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchPct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchPct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchPct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblPitchPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPitchPct.Height = 0.3!
        Me.lblPitchPct.HyperLink = Nothing
        Me.lblPitchPct.Left = 4.984009!
        Me.lblPitchPct.Name = "lblPitchPct"
        Me.lblPitchPct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblPitchPct.Text = "Pitch Pct"
        Me.lblPitchPct.Top = 0.2!
        Me.lblPitchPct.Width = 0.65!
        '
        'lblBillableHours
        '
        Me.lblBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillableHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillableHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillableHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBillableHours.Height = 0.3!
        Me.lblBillableHours.HyperLink = Nothing
        Me.lblBillableHours.Left = 3.034!
        Me.lblBillableHours.Name = "lblBillableHours"
        Me.lblBillableHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblBillableHours.Text = "Billable Hours"
        Me.lblBillableHours.Top = 0.2!
        Me.lblBillableHours.Width = 0.65!
        '
        'lblInternalHours
        '
        Me.lblInternalHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalHours.Height = 0.3!
        Me.lblInternalHours.HyperLink = Nothing
        Me.lblInternalHours.Left = 5.634008!
        Me.lblInternalHours.Name = "lblInternalHours"
        Me.lblInternalHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblInternalHours.Text = "Internal Hours"
        Me.lblInternalHours.Top = 0.2!
        Me.lblInternalHours.Width = 0.65!
        '
        'lblInternalPct
        '
        Me.lblInternalPct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalPct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalPct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalPct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblInternalPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInternalPct.Height = 0.3!
        Me.lblInternalPct.HyperLink = Nothing
        Me.lblInternalPct.Left = 6.284008!
        Me.lblInternalPct.Name = "lblInternalPct"
        Me.lblInternalPct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblInternalPct.Text = "Internal Pct"
        Me.lblInternalPct.Top = 0.2!
        Me.lblInternalPct.Width = 0.65!
        '
        'lblGAHours
        '
        Me.lblGAHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAHours.Height = 0.3!
        Me.lblGAHours.HyperLink = Nothing
        Me.lblGAHours.Left = 6.934009!
        Me.lblGAHours.Name = "lblGAHours"
        Me.lblGAHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblGAHours.Text = "G&A Hours"
        Me.lblGAHours.Top = 0.2!
        Me.lblGAHours.Width = 0.65!
        '
        'lblGAPct
        '
        Me.lblGAPct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAPct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAPct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAPct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblGAPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGAPct.Height = 0.3!
        Me.lblGAPct.HyperLink = Nothing
        Me.lblGAPct.Left = 7.584009!
        Me.lblGAPct.Name = "lblGAPct"
        Me.lblGAPct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblGAPct.Text = "G&A Pct"
        Me.lblGAPct.Top = 0.2!
        Me.lblGAPct.Width = 0.65!
        '
        'lblTrainingHours
        '
        Me.lblTrainingHours.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingHours.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingHours.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingHours.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingHours.Height = 0.3!
        Me.lblTrainingHours.HyperLink = Nothing
        Me.lblTrainingHours.Left = 8.234009!
        Me.lblTrainingHours.Name = "lblTrainingHours"
        Me.lblTrainingHours.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblTrainingHours.Text = "Training Hours"
        Me.lblTrainingHours.Top = 0.2!
        Me.lblTrainingHours.Width = 0.65!
        '
        'lblTrainingPct
        '
        Me.lblTrainingPct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingPct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingPct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingPct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTrainingPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTrainingPct.Height = 0.3!
        Me.lblTrainingPct.HyperLink = Nothing
        Me.lblTrainingPct.Left = 8.884009!
        Me.lblTrainingPct.Name = "lblTrainingPct"
        Me.lblTrainingPct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblTrainingPct.Text = "Training Pct"
        Me.lblTrainingPct.Top = 0.2!
        Me.lblTrainingPct.Width = 0.65!
        '
        'lblTotalPct
        '
        Me.lblTotalPct.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTotalPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotalPct.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTotalPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotalPct.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTotalPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotalPct.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.lblTotalPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotalPct.Height = 0.3!
        Me.lblTotalPct.HyperLink = Nothing
        Me.lblTotalPct.Left = 9.534009!
        Me.lblTotalPct.Name = "lblTotalPct"
        Me.lblTotalPct.Style = "font-size: 7pt; font-weight: bold; text-align: center; text-justify: distribute; vertical-align: middle"
        Me.lblTotalPct.Text = "Total Pct"
        Me.lblTotalPct.Top = 0.2!
        Me.lblTotalPct.Width = 0.65!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupingField, Me.txtResource, Me.txtBasisHours, Me.txtBillableHours, Me.txtBillablePct, Me.txtPitchHours, Me.txtPitchPct, Me.txtInternalHours, Me.txtInternalPct, Me.txtGAHours, Me.txtGAPct, Me.txtTrainingHours, Me.txtTrainingPct, Me.txtTotalPct})
        Me.Detail1.Height = 0.2713334!
        Me.Detail1.Name = "Detail1"
        '
        'txtGroupingField
        '
        Me.txtGroupingField.DataField = "Title"
        Me.txtGroupingField.Height = 0.2!
        Me.txtGroupingField.Left = 0.004000001!
        Me.txtGroupingField.Name = "txtGroupingField"
        Me.txtGroupingField.Style = "font-size: 7pt"
        Me.txtGroupingField.Text = "ResourceTitle"
        Me.txtGroupingField.Top = 0.03!
        Me.txtGroupingField.Width = 1.22!
        '
        'txtResource
        '
        Me.txtResource.DataField = "FullName"
        Me.txtResource.Height = 0.2!
        Me.txtResource.Left = 1.224!
        Me.txtResource.Name = "txtResource"
        Me.txtResource.Style = "font-size: 7pt"
        Me.txtResource.Text = "Resource"
        Me.txtResource.Top = 0.031!
        Me.txtResource.Width = 1.11!
        '
        'txtBasisHours
        '
        Me.txtBasisHours.DataField = "BasisHours"
        Me.txtBasisHours.Height = 0.2!
        Me.txtBasisHours.Left = 2.334!
        Me.txtBasisHours.Name = "txtBasisHours"
        Me.txtBasisHours.OutputFormat = resources.GetString("txtBasisHours.OutputFormat")
        Me.txtBasisHours.Style = "font-size: 7pt"
        Me.txtBasisHours.Text = "BasisHours"
        Me.txtBasisHours.Top = 0.03!
        Me.txtBasisHours.Width = 0.7!
        '
        'txtBillableHours
        '
        Me.txtBillableHours.DataField = "BillableHours"
        Me.txtBillableHours.Height = 0.2!
        Me.txtBillableHours.Left = 3.024!
        Me.txtBillableHours.Name = "txtBillableHours"
        Me.txtBillableHours.OutputFormat = resources.GetString("txtBillableHours.OutputFormat")
        Me.txtBillableHours.Style = "font-size: 7pt"
        Me.txtBillableHours.Text = "BillableHours"
        Me.txtBillableHours.Top = 0.03!
        Me.txtBillableHours.Width = 0.6499999!
        '
        'txtBillablePct
        '
        Me.txtBillablePct.DataField = "BillableHoursPct"
        Me.txtBillablePct.Height = 0.2!
        Me.txtBillablePct.Left = 3.674!
        Me.txtBillablePct.Name = "txtBillablePct"
        Me.txtBillablePct.OutputFormat = resources.GetString("txtBillablePct.OutputFormat")
        Me.txtBillablePct.Style = "font-size: 7pt"
        Me.txtBillablePct.Text = "BillablePct"
        Me.txtBillablePct.Top = 0.031!
        Me.txtBillablePct.Width = 0.6500001!
        '
        'txtPitchHours
        '
        Me.txtPitchHours.DataField = "PitchHours"
        Me.txtPitchHours.Height = 0.2!
        Me.txtPitchHours.Left = 4.334007!
        Me.txtPitchHours.Name = "txtPitchHours"
        Me.txtPitchHours.OutputFormat = resources.GetString("txtPitchHours.OutputFormat")
        Me.txtPitchHours.Style = "font-size: 7pt"
        Me.txtPitchHours.Text = "PitchHours"
        Me.txtPitchHours.Top = 0.03!
        Me.txtPitchHours.Width = 0.6500001!
        '
        'txtPitchPct
        '
        Me.txtPitchPct.DataField = "PitchHoursPct"
        Me.txtPitchPct.Height = 0.2!
        Me.txtPitchPct.Left = 4.984007!
        Me.txtPitchPct.Name = "txtPitchPct"
        Me.txtPitchPct.OutputFormat = resources.GetString("txtPitchPct.OutputFormat")
        Me.txtPitchPct.Style = "font-size: 7pt"
        Me.txtPitchPct.Text = "PitchPct"
        Me.txtPitchPct.Top = 0.031!
        Me.txtPitchPct.Width = 0.6500001!
        '
        'txtInternalHours
        '
        Me.txtInternalHours.DataField = "InternalHours"
        Me.txtInternalHours.Height = 0.2!
        Me.txtInternalHours.Left = 5.634007!
        Me.txtInternalHours.Name = "txtInternalHours"
        Me.txtInternalHours.OutputFormat = resources.GetString("txtInternalHours.OutputFormat")
        Me.txtInternalHours.Style = "font-size: 7pt"
        Me.txtInternalHours.Text = "InternalHours"
        Me.txtInternalHours.Top = 0.031!
        Me.txtInternalHours.Width = 0.6500001!
        '
        'txtInternalPct
        '
        Me.txtInternalPct.DataField = "InternalHoursPct"
        Me.txtInternalPct.Height = 0.2!
        Me.txtInternalPct.Left = 6.284007!
        Me.txtInternalPct.Name = "txtInternalPct"
        Me.txtInternalPct.OutputFormat = resources.GetString("txtInternalPct.OutputFormat")
        Me.txtInternalPct.Style = "font-size: 7pt"
        Me.txtInternalPct.Text = "InternalPct"
        Me.txtInternalPct.Top = 0.03!
        Me.txtInternalPct.Width = 0.6499996!
        '
        'txtGAHours
        '
        Me.txtGAHours.DataField = "GAHours"
        Me.txtGAHours.Height = 0.2!
        Me.txtGAHours.Left = 6.934008!
        Me.txtGAHours.Name = "txtGAHours"
        Me.txtGAHours.OutputFormat = resources.GetString("txtGAHours.OutputFormat")
        Me.txtGAHours.Style = "font-size: 7pt"
        Me.txtGAHours.Text = "GAHours"
        Me.txtGAHours.Top = 0.031!
        Me.txtGAHours.Width = 0.6500001!
        '
        'txtGAPct
        '
        Me.txtGAPct.DataField = "GAHoursPct"
        Me.txtGAPct.Height = 0.2!
        Me.txtGAPct.Left = 7.584007!
        Me.txtGAPct.Name = "txtGAPct"
        Me.txtGAPct.OutputFormat = resources.GetString("txtGAPct.OutputFormat")
        Me.txtGAPct.Style = "font-size: 7pt"
        Me.txtGAPct.Text = "GAPct"
        Me.txtGAPct.Top = 0.031!
        Me.txtGAPct.Width = 0.6500006!
        '
        'txtTrainingHours
        '
        Me.txtTrainingHours.DataField = "TrainingHours"
        Me.txtTrainingHours.Height = 0.2!
        Me.txtTrainingHours.Left = 8.234009!
        Me.txtTrainingHours.Name = "txtTrainingHours"
        Me.txtTrainingHours.OutputFormat = resources.GetString("txtTrainingHours.OutputFormat")
        Me.txtTrainingHours.Style = "font-size: 7pt"
        Me.txtTrainingHours.Text = "TrainingHours"
        Me.txtTrainingHours.Top = 0.03!
        Me.txtTrainingHours.Width = 0.6499996!
        '
        'txtTrainingPct
        '
        Me.txtTrainingPct.DataField = "TrainingHoursPct"
        Me.txtTrainingPct.Height = 0.2!
        Me.txtTrainingPct.Left = 8.884008!
        Me.txtTrainingPct.Name = "txtTrainingPct"
        Me.txtTrainingPct.OutputFormat = resources.GetString("txtTrainingPct.OutputFormat")
        Me.txtTrainingPct.Style = "font-size: 7pt"
        Me.txtTrainingPct.Text = "TrainingPct"
        Me.txtTrainingPct.Top = 0.03!
        Me.txtTrainingPct.Width = 0.6499996!
        '
        'txtTotalPct
        '
        Me.txtTotalPct.DataField = "TotalHoursPct"
        Me.txtTotalPct.Height = 0.2!
        Me.txtTotalPct.Left = 9.534008!
        Me.txtTotalPct.Name = "txtTotalPct"
        Me.txtTotalPct.OutputFormat = resources.GetString("txtTotalPct.OutputFormat")
        Me.txtTotalPct.Style = "font-size: 7pt"
        Me.txtTotalPct.Text = "TotalPct"
        Me.txtTotalPct.Top = 0.031!
        Me.txtTotalPct.Width = 0.6499996!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.25!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBasisHoursGT, Me.txtBillableHoursGT, Me.txtBillablePctGT, Me.txtPitchHoursGT, Me.txtPitchPctGT, Me.txtInternalHoursGT, Me.txtInternalPctGT, Me.txtGAHoursGT, Me.txtGAPctGT, Me.txtTrainingHoursGT, Me.txtTrainingPctGT, Me.txtTotalPctGT, Me.txtTotalHoursGT, Me.lblGrandTotalLabel})
        Me.ReportFooter1.Height = 0.25!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'txtBasisHoursGT
        '
        Me.txtBasisHoursGT.DataField = "BasisHours"
        Me.txtBasisHoursGT.Height = 0.2!
        Me.txtBasisHoursGT.Left = 2.334!
        Me.txtBasisHoursGT.Name = "txtBasisHoursGT"
        Me.txtBasisHoursGT.OutputFormat = resources.GetString("txtBasisHoursGT.OutputFormat")
        Me.txtBasisHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBasisHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBasisHoursGT.Text = "BasisHours"
        Me.txtBasisHoursGT.Top = 1.862645E-09!
        Me.txtBasisHoursGT.Width = 0.7!
        '
        'txtBillableHoursGT
        '
        Me.txtBillableHoursGT.DataField = "BillableHours"
        Me.txtBillableHoursGT.Height = 0.2!
        Me.txtBillableHoursGT.Left = 3.034!
        Me.txtBillableHoursGT.Name = "txtBillableHoursGT"
        Me.txtBillableHoursGT.OutputFormat = resources.GetString("txtBillableHoursGT.OutputFormat")
        Me.txtBillableHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBillableHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBillableHoursGT.Text = "BillableHours"
        Me.txtBillableHoursGT.Top = 0!
        Me.txtBillableHoursGT.Width = 0.6499999!
        '
        'txtBillablePctGT
        '
        Me.txtBillablePctGT.Height = 0.2!
        Me.txtBillablePctGT.Left = 3.674!
        Me.txtBillablePctGT.Name = "txtBillablePctGT"
        Me.txtBillablePctGT.OutputFormat = resources.GetString("txtBillablePctGT.OutputFormat")
        Me.txtBillablePctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBillablePctGT.Text = "BillablePct"
        Me.txtBillablePctGT.Top = 0!
        Me.txtBillablePctGT.Width = 0.6500001!
        '
        'txtPitchHoursGT
        '
        Me.txtPitchHoursGT.DataField = "PitchHours"
        Me.txtPitchHoursGT.Height = 0.2!
        Me.txtPitchHoursGT.Left = 4.334007!
        Me.txtPitchHoursGT.Name = "txtPitchHoursGT"
        Me.txtPitchHoursGT.OutputFormat = resources.GetString("txtPitchHoursGT.OutputFormat")
        Me.txtPitchHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtPitchHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtPitchHoursGT.Text = "PitchHours"
        Me.txtPitchHoursGT.Top = 0!
        Me.txtPitchHoursGT.Width = 0.6500001!
        '
        'txtPitchPctGT
        '
        Me.txtPitchPctGT.Height = 0.2!
        Me.txtPitchPctGT.Left = 4.984007!
        Me.txtPitchPctGT.Name = "txtPitchPctGT"
        Me.txtPitchPctGT.OutputFormat = resources.GetString("txtPitchPctGT.OutputFormat")
        Me.txtPitchPctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtPitchPctGT.Text = "PitchPct"
        Me.txtPitchPctGT.Top = 0!
        Me.txtPitchPctGT.Width = 0.6500001!
        '
        'txtInternalHoursGT
        '
        Me.txtInternalHoursGT.DataField = "InternalHours"
        Me.txtInternalHoursGT.Height = 0.2!
        Me.txtInternalHoursGT.Left = 5.634007!
        Me.txtInternalHoursGT.Name = "txtInternalHoursGT"
        Me.txtInternalHoursGT.OutputFormat = resources.GetString("txtInternalHoursGT.OutputFormat")
        Me.txtInternalHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtInternalHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtInternalHoursGT.Text = "InternalHours"
        Me.txtInternalHoursGT.Top = 0!
        Me.txtInternalHoursGT.Width = 0.6500001!
        '
        'txtInternalPctGT
        '
        Me.txtInternalPctGT.Height = 0.2!
        Me.txtInternalPctGT.Left = 6.284007!
        Me.txtInternalPctGT.Name = "txtInternalPctGT"
        Me.txtInternalPctGT.OutputFormat = resources.GetString("txtInternalPctGT.OutputFormat")
        Me.txtInternalPctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtInternalPctGT.Text = "InternalPct"
        Me.txtInternalPctGT.Top = 0!
        Me.txtInternalPctGT.Width = 0.6499997!
        '
        'txtGAHoursGT
        '
        Me.txtGAHoursGT.DataField = "GAHours"
        Me.txtGAHoursGT.Height = 0.2!
        Me.txtGAHoursGT.Left = 6.934008!
        Me.txtGAHoursGT.Name = "txtGAHoursGT"
        Me.txtGAHoursGT.OutputFormat = resources.GetString("txtGAHoursGT.OutputFormat")
        Me.txtGAHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtGAHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGAHoursGT.Text = "GAHours"
        Me.txtGAHoursGT.Top = 0!
        Me.txtGAHoursGT.Width = 0.6500001!
        '
        'txtGAPctGT
        '
        Me.txtGAPctGT.DataField = "GAHoursPct"
        Me.txtGAPctGT.Height = 0.2!
        Me.txtGAPctGT.Left = 7.584007!
        Me.txtGAPctGT.Name = "txtGAPctGT"
        Me.txtGAPctGT.OutputFormat = resources.GetString("txtGAPctGT.OutputFormat")
        Me.txtGAPctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtGAPctGT.Text = "GAPct"
        Me.txtGAPctGT.Top = 0!
        Me.txtGAPctGT.Width = 0.6500006!
        '
        'txtTrainingHoursGT
        '
        Me.txtTrainingHoursGT.DataField = "TrainingHours"
        Me.txtTrainingHoursGT.Height = 0.2!
        Me.txtTrainingHoursGT.Left = 8.234009!
        Me.txtTrainingHoursGT.Name = "txtTrainingHoursGT"
        Me.txtTrainingHoursGT.OutputFormat = resources.GetString("txtTrainingHoursGT.OutputFormat")
        Me.txtTrainingHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTrainingHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTrainingHoursGT.Text = "TrainingHours"
        Me.txtTrainingHoursGT.Top = 0!
        Me.txtTrainingHoursGT.Width = 0.6499997!
        '
        'txtTrainingPctGT
        '
        Me.txtTrainingPctGT.DataField = "TrainingHoursPct"
        Me.txtTrainingPctGT.Height = 0.2!
        Me.txtTrainingPctGT.Left = 8.884008!
        Me.txtTrainingPctGT.Name = "txtTrainingPctGT"
        Me.txtTrainingPctGT.OutputFormat = resources.GetString("txtTrainingPctGT.OutputFormat")
        Me.txtTrainingPctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTrainingPctGT.Text = "TrainingPct"
        Me.txtTrainingPctGT.Top = 0!
        Me.txtTrainingPctGT.Width = 0.6499997!
        '
        'txtTotalPctGT
        '
        Me.txtTotalPctGT.DataField = "TotalHoursPct"
        Me.txtTotalPctGT.Height = 0.2!
        Me.txtTotalPctGT.Left = 9.534008!
        Me.txtTotalPctGT.Name = "txtTotalPctGT"
        Me.txtTotalPctGT.OutputFormat = resources.GetString("txtTotalPctGT.OutputFormat")
        Me.txtTotalPctGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTotalPctGT.Text = "TotalPct"
        Me.txtTotalPctGT.Top = 0!
        Me.txtTotalPctGT.Width = 0.6499997!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Height = 0!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBasisHoursST, Me.txtBillableHoursST, Me.txtBillablePctST, Me.txtPitchHoursST, Me.txtPitchPctST, Me.txtInternalHoursST, Me.txtInternalPctST, Me.txtGAHoursST, Me.txtGAPctST, Me.txtTrainingHoursST, Me.txtTrainingPctST, Me.txtTotalPctST, Me.txtSubtotalLabel, Me.txtTotalHoursST})
        Me.GroupFooter1.Height = 0.25!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtBasisHoursST
        '
        Me.txtBasisHoursST.DataField = "BasisHours"
        Me.txtBasisHoursST.Height = 0.2!
        Me.txtBasisHoursST.Left = 2.334!
        Me.txtBasisHoursST.Name = "txtBasisHoursST"
        Me.txtBasisHoursST.OutputFormat = resources.GetString("txtBasisHoursST.OutputFormat")
        Me.txtBasisHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBasisHoursST.SummaryGroup = "GroupHeader1"
        Me.txtBasisHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBasisHoursST.Text = "BasisHours"
        Me.txtBasisHoursST.Top = 1.862645E-09!
        Me.txtBasisHoursST.Width = 0.7!
        '
        'txtBillableHoursST
        '
        Me.txtBillableHoursST.DataField = "BillableHours"
        Me.txtBillableHoursST.Height = 0.2!
        Me.txtBillableHoursST.Left = 3.024!
        Me.txtBillableHoursST.Name = "txtBillableHoursST"
        Me.txtBillableHoursST.OutputFormat = resources.GetString("txtBillableHoursST.OutputFormat")
        Me.txtBillableHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBillableHoursST.SummaryGroup = "GroupHeader1"
        Me.txtBillableHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBillableHoursST.Text = "BillableHours"
        Me.txtBillableHoursST.Top = 0!
        Me.txtBillableHoursST.Width = 0.6499999!
        '
        'txtBillablePctST
        '
        Me.txtBillablePctST.Height = 0.2!
        Me.txtBillablePctST.Left = 3.674!
        Me.txtBillablePctST.Name = "txtBillablePctST"
        Me.txtBillablePctST.OutputFormat = resources.GetString("txtBillablePctST.OutputFormat")
        Me.txtBillablePctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtBillablePctST.Text = "BillablePct"
        Me.txtBillablePctST.Top = 0!
        Me.txtBillablePctST.Width = 0.6500001!
        '
        'txtPitchHoursST
        '
        Me.txtPitchHoursST.DataField = "PitchHours"
        Me.txtPitchHoursST.Height = 0.2!
        Me.txtPitchHoursST.Left = 4.334007!
        Me.txtPitchHoursST.Name = "txtPitchHoursST"
        Me.txtPitchHoursST.OutputFormat = resources.GetString("txtPitchHoursST.OutputFormat")
        Me.txtPitchHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtPitchHoursST.SummaryGroup = "GroupHeader1"
        Me.txtPitchHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtPitchHoursST.Text = "PitchHours"
        Me.txtPitchHoursST.Top = 0!
        Me.txtPitchHoursST.Width = 0.6500001!
        '
        'txtPitchPctST
        '
        Me.txtPitchPctST.Height = 0.2!
        Me.txtPitchPctST.Left = 4.984007!
        Me.txtPitchPctST.Name = "txtPitchPctST"
        Me.txtPitchPctST.OutputFormat = resources.GetString("txtPitchPctST.OutputFormat")
        Me.txtPitchPctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtPitchPctST.Text = "PitchPct"
        Me.txtPitchPctST.Top = 0!
        Me.txtPitchPctST.Width = 0.6500001!
        '
        'txtInternalHoursST
        '
        Me.txtInternalHoursST.DataField = "InternalHours"
        Me.txtInternalHoursST.Height = 0.2!
        Me.txtInternalHoursST.Left = 5.634007!
        Me.txtInternalHoursST.Name = "txtInternalHoursST"
        Me.txtInternalHoursST.OutputFormat = resources.GetString("txtInternalHoursST.OutputFormat")
        Me.txtInternalHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtInternalHoursST.SummaryGroup = "GroupHeader1"
        Me.txtInternalHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInternalHoursST.Text = "InternalHours"
        Me.txtInternalHoursST.Top = 0!
        Me.txtInternalHoursST.Width = 0.6500001!
        '
        'txtInternalPctST
        '
        Me.txtInternalPctST.Height = 0.2!
        Me.txtInternalPctST.Left = 6.284007!
        Me.txtInternalPctST.Name = "txtInternalPctST"
        Me.txtInternalPctST.OutputFormat = resources.GetString("txtInternalPctST.OutputFormat")
        Me.txtInternalPctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtInternalPctST.Text = "InternalPct"
        Me.txtInternalPctST.Top = 0!
        Me.txtInternalPctST.Width = 0.6499997!
        '
        'txtGAHoursST
        '
        Me.txtGAHoursST.DataField = "GAHours"
        Me.txtGAHoursST.Height = 0.2!
        Me.txtGAHoursST.Left = 6.934008!
        Me.txtGAHoursST.Name = "txtGAHoursST"
        Me.txtGAHoursST.OutputFormat = resources.GetString("txtGAHoursST.OutputFormat")
        Me.txtGAHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtGAHoursST.SummaryGroup = "GroupHeader1"
        Me.txtGAHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGAHoursST.Text = "GAHours"
        Me.txtGAHoursST.Top = 0!
        Me.txtGAHoursST.Width = 0.6500001!
        '
        'txtGAPctST
        '
        Me.txtGAPctST.Height = 0.2!
        Me.txtGAPctST.Left = 7.584007!
        Me.txtGAPctST.Name = "txtGAPctST"
        Me.txtGAPctST.OutputFormat = resources.GetString("txtGAPctST.OutputFormat")
        Me.txtGAPctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtGAPctST.Text = "GAPct"
        Me.txtGAPctST.Top = 0!
        Me.txtGAPctST.Width = 0.6500006!
        '
        'txtTrainingHoursST
        '
        Me.txtTrainingHoursST.DataField = "TrainingHours"
        Me.txtTrainingHoursST.Height = 0.2!
        Me.txtTrainingHoursST.Left = 8.234009!
        Me.txtTrainingHoursST.Name = "txtTrainingHoursST"
        Me.txtTrainingHoursST.OutputFormat = resources.GetString("txtTrainingHoursST.OutputFormat")
        Me.txtTrainingHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTrainingHoursST.SummaryGroup = "GroupHeader1"
        Me.txtTrainingHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTrainingHoursST.Text = "TrainingHours"
        Me.txtTrainingHoursST.Top = 0!
        Me.txtTrainingHoursST.Width = 0.6499997!
        '
        'txtTrainingPctST
        '
        Me.txtTrainingPctST.Height = 0.2!
        Me.txtTrainingPctST.Left = 8.884008!
        Me.txtTrainingPctST.Name = "txtTrainingPctST"
        Me.txtTrainingPctST.OutputFormat = resources.GetString("txtTrainingPctST.OutputFormat")
        Me.txtTrainingPctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTrainingPctST.Text = "TrainingPct"
        Me.txtTrainingPctST.Top = 0!
        Me.txtTrainingPctST.Width = 0.6499997!
        '
        'txtTotalPctST
        '
        Me.txtTotalPctST.Height = 0.2!
        Me.txtTotalPctST.Left = 9.534008!
        Me.txtTotalPctST.Name = "txtTotalPctST"
        Me.txtTotalPctST.OutputFormat = resources.GetString("txtTotalPctST.OutputFormat")
        Me.txtTotalPctST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTotalPctST.Text = "TotalPct"
        Me.txtTotalPctST.Top = 0!
        Me.txtTotalPctST.Width = 0.6499997!
        '
        'txtSubtotalLabel
        '
        Me.txtSubtotalLabel.Height = 0.2!
        Me.txtSubtotalLabel.Left = 0.169!
        Me.txtSubtotalLabel.Name = "txtSubtotalLabel"
        Me.txtSubtotalLabel.Style = "font-size: 7pt; font-weight: bold"
        Me.txtSubtotalLabel.Text = "SubtotalLabel"
        Me.txtSubtotalLabel.Top = 0!
        Me.txtSubtotalLabel.Width = 2.175!
        '
        'txtTotalHoursST
        '
        Me.txtTotalHoursST.DataField = "TotalHours"
        Me.txtTotalHoursST.Height = 0.2!
        Me.txtTotalHoursST.Left = 0!
        Me.txtTotalHoursST.Name = "txtTotalHoursST"
        Me.txtTotalHoursST.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTotalHoursST.SummaryGroup = "GroupHeader1"
        Me.txtTotalHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalHoursST.Text = "TotalHours"
        Me.txtTotalHoursST.Top = 0!
        Me.txtTotalHoursST.Visible = False
        Me.txtTotalHoursST.Width = 0.198!
        '
        'txtTotalHoursGT
        '
        Me.txtTotalHoursGT.DataField = "TotalHours"
        Me.txtTotalHoursGT.Height = 0.2!
        Me.txtTotalHoursGT.Left = 0!
        Me.txtTotalHoursGT.Name = "txtTotalHoursGT"
        Me.txtTotalHoursGT.Style = "font-size: 7pt; font-weight: bold"
        Me.txtTotalHoursGT.SummaryGroup = "GroupHeader1"
        Me.txtTotalHoursGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalHoursGT.Text = "TotalHours"
        Me.txtTotalHoursGT.Top = 0!
        Me.txtTotalHoursGT.Visible = False
        Me.txtTotalHoursGT.Width = 0.198!
        '
        'lblGrandTotalLabel
        '
        Me.lblGrandTotalLabel.Height = 0.2!
        Me.lblGrandTotalLabel.HyperLink = Nothing
        Me.lblGrandTotalLabel.Left = 0.1980001!
        Me.lblGrandTotalLabel.Name = "lblGrandTotalLabel"
        Me.lblGrandTotalLabel.Style = "font-size: 7pt; font-weight: bold"
        Me.lblGrandTotalLabel.Text = "Grand Total"
        Me.lblGrandTotalLabel.Top = 0!
        Me.lblGrandTotalLabel.Width = 2.146!
        '
        'rptProjectResourceUtiliaztionZALVEBEX
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.204!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.lblGroupingField, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblResource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBasisHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBillablePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPitchHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPitchPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInternalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInternalPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGAHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGAPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTrainingHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTrainingPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupingField, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtResource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBasisHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillablePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBasisHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillablePctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchPctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalPctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAPctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingPctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalPctGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBasisHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillablePctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPitchPctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInternalPctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGAPctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrainingPctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalPctST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubtotalLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHoursGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrandTotalLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents lblGroupingField As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblResource As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblBasisHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblBillablePct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPitchHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPitchPct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblBillableHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblInternalHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblInternalPct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblGAHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblGAPct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTrainingHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTrainingPct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTotalPct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtGroupingField As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtResource As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBasisHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillablePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBasisHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillableHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillablePctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchPctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalPctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAPctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingPctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalPctGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtBasisHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillableHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBillablePctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPitchPctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInternalPctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGAPctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTrainingPctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalPctST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSubtotalLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalHoursGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblGrandTotalLabel As GrapeCity.ActiveReports.SectionReportModel.Label
End Class
