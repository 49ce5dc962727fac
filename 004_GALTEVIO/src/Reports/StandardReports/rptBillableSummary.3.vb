Imports WJFramework
Imports WJFramework.UtilityFunctions.ReportFunctions
Imports WJFramework.UtilityFunctions
Imports DDCssLib

Namespace Reports.StandardReports
Partial Public Class rptBillableSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


#Region " Report Designer generated code "
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillableSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPlanChargeable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercOfPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanNonChargeable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox72 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GT_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercOfPlan_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercTotal_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercPlan_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercTotal_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercTot_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox75 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ghGroup2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfGroup2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g2_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_CHPercOfPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_CHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_NCHPercPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_NCHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_PercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.g2_CHVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2_PlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghGroup1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghGroup3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfGroup3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.g3_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_CHVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_CHPercOfPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_CHPercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_NCPercPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_NCPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_PercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3_PlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfGroup1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g1_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_CHPercOfPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_CHPercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_CHVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_NCPercPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_NCPercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_PercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1_PlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPlanChargeable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanNonChargeable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox72, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox75, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_CHPercOfPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_CHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_NCHPercPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_NCHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_PercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_CHVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2_PlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_CHVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_CHPercOfPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_CHPercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_NCPercPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_NCPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_PercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3_PlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_CHPercOfPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_CHPercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_CHVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_NCPercPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_NCPercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_PercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1_PlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanChargeable, Me.txtName, Me.txtHoursBillable, Me.txtCHPercOfPlan, Me.txtCHPercTotal, Me.txtPlanNonChargeable, Me.txtNCActual, Me.txtNCHPercPlan, Me.txtNCHPercTotal, Me.txtPlanTotal, Me.txtHoursTotal, Me.txtPercTot, Me.TextBox72, Me.txtPlanPerc})
        Me.Detail.Height = 0.18725!
        Me.Detail.Name = "Detail"
        '
        'txtPlanChargeable
        '
        Me.txtPlanChargeable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanChargeable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanChargeable.DataField = "HoursPlanBillable"
        Me.txtPlanChargeable.Height = 0.15625!
        Me.txtPlanChargeable.Left = 2.275!
        Me.txtPlanChargeable.Name = "txtPlanChargeable"
        Me.txtPlanChargeable.OutputFormat = resources.GetString("txtPlanChargeable.OutputFormat")
        Me.txtPlanChargeable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPlanChargeable.Tag = "detail"
        Me.txtPlanChargeable.Text = Nothing
        Me.txtPlanChargeable.Top = 0.0!
        Me.txtPlanChargeable.Width = 0.625!
        '
        'txtName
        '
        Me.txtName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtName.DataField = ""
        Me.txtName.Height = 0.15625!
        Me.txtName.Left = 0.0!
        Me.txtName.Name = "txtName"
        Me.txtName.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtName.Tag = "detail"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0.0!
        Me.txtName.Width = 2.225!
        '
        'txtHoursBillable
        '
        Me.txtHoursBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursBillable.DataField = "HoursBillable"
        Me.txtHoursBillable.Height = 0.15625!
        Me.txtHoursBillable.Left = 2.9!
        Me.txtHoursBillable.Name = "txtHoursBillable"
        Me.txtHoursBillable.OutputFormat = resources.GetString("txtHoursBillable.OutputFormat")
        Me.txtHoursBillable.Style = "text-align: right"
        Me.txtHoursBillable.Tag = "detail"
        Me.txtHoursBillable.Text = Nothing
        Me.txtHoursBillable.Top = 0.0!
        Me.txtHoursBillable.Width = 0.625!
        '
        'txtCHPercOfPlan
        '
        Me.txtCHPercOfPlan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtCHPercOfPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercOfPlan.Height = 0.15625!
        Me.txtCHPercOfPlan.Left = 3.525!
        Me.txtCHPercOfPlan.Name = "txtCHPercOfPlan"
        Me.txtCHPercOfPlan.OutputFormat = resources.GetString("txtCHPercOfPlan.OutputFormat")
        Me.txtCHPercOfPlan.Style = "text-align: right"
        Me.txtCHPercOfPlan.Tag = "detail"
        Me.txtCHPercOfPlan.Text = Nothing
        Me.txtCHPercOfPlan.Top = 0.0!
        Me.txtCHPercOfPlan.Width = 0.5!
        '
        'txtCHPercTotal
        '
        Me.txtCHPercTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtCHPercTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercTotal.Height = 0.15625!
        Me.txtCHPercTotal.Left = 4.025!
        Me.txtCHPercTotal.Name = "txtCHPercTotal"
        Me.txtCHPercTotal.OutputFormat = resources.GetString("txtCHPercTotal.OutputFormat")
        Me.txtCHPercTotal.Style = "text-align: right"
        Me.txtCHPercTotal.Tag = "detail"
        Me.txtCHPercTotal.Text = Nothing
        Me.txtCHPercTotal.Top = 0.0!
        Me.txtCHPercTotal.Width = 0.5625!
        '
        'txtPlanNonChargeable
        '
        Me.txtPlanNonChargeable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanNonChargeable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanNonChargeable.Height = 0.15625!
        Me.txtPlanNonChargeable.Left = 5.237!
        Me.txtPlanNonChargeable.Name = "txtPlanNonChargeable"
        Me.txtPlanNonChargeable.OutputFormat = resources.GetString("txtPlanNonChargeable.OutputFormat")
        Me.txtPlanNonChargeable.Style = "text-align: right"
        Me.txtPlanNonChargeable.Tag = "detail"
        Me.txtPlanNonChargeable.Text = Nothing
        Me.txtPlanNonChargeable.Top = 0.0!
        Me.txtPlanNonChargeable.Width = 0.65!
        '
        'txtNCActual
        '
        Me.txtNCActual.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCActual.Height = 0.15625!
        Me.txtNCActual.Left = 5.887!
        Me.txtNCActual.Name = "txtNCActual"
        Me.txtNCActual.OutputFormat = resources.GetString("txtNCActual.OutputFormat")
        Me.txtNCActual.Style = "text-align: right"
        Me.txtNCActual.Tag = "detail"
        Me.txtNCActual.Text = Nothing
        Me.txtNCActual.Top = 0.0!
        Me.txtNCActual.Width = 0.65!
        '
        'txtNCHPercPlan
        '
        Me.txtNCHPercPlan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCHPercPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercPlan.Height = 0.15625!
        Me.txtNCHPercPlan.Left = 6.537!
        Me.txtNCHPercPlan.Name = "txtNCHPercPlan"
        Me.txtNCHPercPlan.OutputFormat = resources.GetString("txtNCHPercPlan.OutputFormat")
        Me.txtNCHPercPlan.Style = "text-align: right"
        Me.txtNCHPercPlan.Tag = "detail"
        Me.txtNCHPercPlan.Text = Nothing
        Me.txtNCHPercPlan.Top = 0.0!
        Me.txtNCHPercPlan.Width = 0.53125!
        '
        'txtNCHPercTotal
        '
        Me.txtNCHPercTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCHPercTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercTotal.Height = 0.15625!
        Me.txtNCHPercTotal.Left = 7.063501!
        Me.txtNCHPercTotal.Name = "txtNCHPercTotal"
        Me.txtNCHPercTotal.OutputFormat = resources.GetString("txtNCHPercTotal.OutputFormat")
        Me.txtNCHPercTotal.Style = "text-align: right"
        Me.txtNCHPercTotal.Tag = "detail"
        Me.txtNCHPercTotal.Text = Nothing
        Me.txtNCHPercTotal.Top = 0.0!
        Me.txtNCHPercTotal.Width = 0.53125!
        '
        'txtPlanTotal
        '
        Me.txtPlanTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanTotal.DataField = "HoursPlanAvailable"
        Me.txtPlanTotal.Height = 0.15625!
        Me.txtPlanTotal.Left = 7.6!
        Me.txtPlanTotal.Name = "txtPlanTotal"
        Me.txtPlanTotal.OutputFormat = resources.GetString("txtPlanTotal.OutputFormat")
        Me.txtPlanTotal.Style = "text-align: right"
        Me.txtPlanTotal.Tag = "detail"
        Me.txtPlanTotal.Text = Nothing
        Me.txtPlanTotal.Top = 0.0!
        Me.txtPlanTotal.Width = 0.65!
        '
        'txtHoursTotal
        '
        Me.txtHoursTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursTotal.DataField = "HoursTotal"
        Me.txtHoursTotal.Height = 0.15625!
        Me.txtHoursTotal.Left = 8.250001!
        Me.txtHoursTotal.Name = "txtHoursTotal"
        Me.txtHoursTotal.OutputFormat = resources.GetString("txtHoursTotal.OutputFormat")
        Me.txtHoursTotal.Style = "text-align: right"
        Me.txtHoursTotal.Tag = "detail"
        Me.txtHoursTotal.Text = Nothing
        Me.txtHoursTotal.Top = 0.0!
        Me.txtHoursTotal.Width = 0.65!
        '
        'txtPercTot
        '
        Me.txtPercTot.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPercTot.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercTot.Height = 0.15625!
        Me.txtPercTot.Left = 8.900001!
        Me.txtPercTot.Name = "txtPercTot"
        Me.txtPercTot.OutputFormat = resources.GetString("txtPercTot.OutputFormat")
        Me.txtPercTot.Style = "text-align: right"
        Me.txtPercTot.Tag = "detail"
        Me.txtPercTot.Text = Nothing
        Me.txtPercTot.Top = 0.0!
        Me.txtPercTot.Width = 0.53125!
        '
        'TextBox72
        '
        Me.TextBox72.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox72.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox72.DataField = "CHVariance"
        Me.TextBox72.Height = 0.15625!
        Me.TextBox72.Left = 4.5875!
        Me.TextBox72.Name = "TextBox72"
        Me.TextBox72.OutputFormat = resources.GetString("TextBox72.OutputFormat")
        Me.TextBox72.Style = "text-align: right"
        Me.TextBox72.Tag = "detail"
        Me.TextBox72.Text = Nothing
        Me.TextBox72.Top = 0.0!
        Me.TextBox72.Width = 0.65!
        '
        'txtPlanPerc
        '
        Me.txtPlanPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc.DataField = ""
        Me.txtPlanPerc.DistinctField = ""
        Me.txtPlanPerc.Height = 0.15625!
        Me.txtPlanPerc.Left = 9.432!
        Me.txtPlanPerc.Name = "txtPlanPerc"
        Me.txtPlanPerc.OutputFormat = resources.GetString("txtPlanPerc.OutputFormat")
        Me.txtPlanPerc.Style = "text-align: right"
        Me.txtPlanPerc.SummaryGroup = ""
        Me.txtPlanPerc.Tag = "detail"
        Me.txtPlanPerc.Text = Nothing
        Me.txtPlanPerc.Top = 0.016!
        Me.txtPlanPerc.Width = 0.5302505!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.GT_CHPlan, Me.GT_CHActual, Me.txtCHPercOfPlan_GT, Me.txtCHPercTotal_GT, Me.GT_NCPlan, Me.GT_NCActual, Me.txtNCHPercPlan_GT, Me.txtNCHPercTotal_GT, Me.GT_TotPlan, Me.GT_TotActual, Me.txtPercTot_GT, Me.TextBox75, Me.txtPlanPerc_GT})
        Me.ReportFooter.Name = "ReportFooter"
        '
        'GT_CHPlan
        '
        Me.GT_CHPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_CHPlan.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_CHPlan.DataField = "HoursPlanBillable"
        Me.GT_CHPlan.Height = 0.15625!
        Me.GT_CHPlan.Left = 2.25!
        Me.GT_CHPlan.Name = "GT_CHPlan"
        Me.GT_CHPlan.OutputFormat = resources.GetString("GT_CHPlan.OutputFormat")
        Me.GT_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.GT_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_CHPlan.Text = Nothing
        Me.GT_CHPlan.Top = 0.062!
        Me.GT_CHPlan.Width = 0.65!
        '
        'GT_CHActual
        '
        Me.GT_CHActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_CHActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_CHActual.DataField = "HoursBillable"
        Me.GT_CHActual.Height = 0.15625!
        Me.GT_CHActual.Left = 2.875!
        Me.GT_CHActual.Name = "GT_CHActual"
        Me.GT_CHActual.OutputFormat = resources.GetString("GT_CHActual.OutputFormat")
        Me.GT_CHActual.Style = "text-align: right"
        Me.GT_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_CHActual.Text = Nothing
        Me.GT_CHActual.Top = 0.0625!
        Me.GT_CHActual.Width = 0.65!
        '
        'txtCHPercOfPlan_GT
        '
        Me.txtCHPercOfPlan_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtCHPercOfPlan_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercOfPlan_GT.Height = 0.15625!
        Me.txtCHPercOfPlan_GT.Left = 3.525!
        Me.txtCHPercOfPlan_GT.Name = "txtCHPercOfPlan_GT"
        Me.txtCHPercOfPlan_GT.OutputFormat = resources.GetString("txtCHPercOfPlan_GT.OutputFormat")
        Me.txtCHPercOfPlan_GT.Style = "text-align: right"
        Me.txtCHPercOfPlan_GT.Text = Nothing
        Me.txtCHPercOfPlan_GT.Top = 0.0625!
        Me.txtCHPercOfPlan_GT.Width = 0.5!
        '
        'txtCHPercTotal_GT
        '
        Me.txtCHPercTotal_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtCHPercTotal_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercTotal_GT.Height = 0.15625!
        Me.txtCHPercTotal_GT.Left = 4.025!
        Me.txtCHPercTotal_GT.Name = "txtCHPercTotal_GT"
        Me.txtCHPercTotal_GT.OutputFormat = resources.GetString("txtCHPercTotal_GT.OutputFormat")
        Me.txtCHPercTotal_GT.Style = "text-align: right"
        Me.txtCHPercTotal_GT.Text = Nothing
        Me.txtCHPercTotal_GT.Top = 0.0625!
        Me.txtCHPercTotal_GT.Width = 0.5625!
        '
        'GT_NCPlan
        '
        Me.GT_NCPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_NCPlan.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_NCPlan.Height = 0.15625!
        Me.GT_NCPlan.Left = 5.237!
        Me.GT_NCPlan.Name = "GT_NCPlan"
        Me.GT_NCPlan.OutputFormat = resources.GetString("GT_NCPlan.OutputFormat")
        Me.GT_NCPlan.Style = "text-align: right"
        Me.GT_NCPlan.Text = Nothing
        Me.GT_NCPlan.Top = 0.0625!
        Me.GT_NCPlan.Width = 0.65!
        '
        'GT_NCActual
        '
        Me.GT_NCActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_NCActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_NCActual.DataField = "=HoursTotal - HoursBillable"
        Me.GT_NCActual.Height = 0.15625!
        Me.GT_NCActual.Left = 5.887!
        Me.GT_NCActual.Name = "GT_NCActual"
        Me.GT_NCActual.OutputFormat = resources.GetString("GT_NCActual.OutputFormat")
        Me.GT_NCActual.Style = "text-align: right"
        Me.GT_NCActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_NCActual.Text = Nothing
        Me.GT_NCActual.Top = 0.062!
        Me.GT_NCActual.Width = 0.65!
        '
        'txtNCHPercPlan_GT
        '
        Me.txtNCHPercPlan_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtNCHPercPlan_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercPlan_GT.Height = 0.15625!
        Me.txtNCHPercPlan_GT.Left = 6.537!
        Me.txtNCHPercPlan_GT.Name = "txtNCHPercPlan_GT"
        Me.txtNCHPercPlan_GT.OutputFormat = resources.GetString("txtNCHPercPlan_GT.OutputFormat")
        Me.txtNCHPercPlan_GT.Style = "text-align: right"
        Me.txtNCHPercPlan_GT.Text = Nothing
        Me.txtNCHPercPlan_GT.Top = 0.062!
        Me.txtNCHPercPlan_GT.Width = 0.53125!
        '
        'txtNCHPercTotal_GT
        '
        Me.txtNCHPercTotal_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtNCHPercTotal_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercTotal_GT.Height = 0.15625!
        Me.txtNCHPercTotal_GT.Left = 7.064!
        Me.txtNCHPercTotal_GT.Name = "txtNCHPercTotal_GT"
        Me.txtNCHPercTotal_GT.OutputFormat = resources.GetString("txtNCHPercTotal_GT.OutputFormat")
        Me.txtNCHPercTotal_GT.Style = "text-align: right"
        Me.txtNCHPercTotal_GT.Text = Nothing
        Me.txtNCHPercTotal_GT.Top = 0.062!
        Me.txtNCHPercTotal_GT.Width = 0.53125!
        '
        'GT_TotPlan
        '
        Me.GT_TotPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_TotPlan.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_TotPlan.DataField = "HoursPlanAvailable"
        Me.GT_TotPlan.Height = 0.15625!
        Me.GT_TotPlan.Left = 7.6!
        Me.GT_TotPlan.Name = "GT_TotPlan"
        Me.GT_TotPlan.OutputFormat = resources.GetString("GT_TotPlan.OutputFormat")
        Me.GT_TotPlan.Style = "text-align: right"
        Me.GT_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_TotPlan.Text = Nothing
        Me.GT_TotPlan.Top = 0.062!
        Me.GT_TotPlan.Width = 0.65!
        '
        'GT_TotActual
        '
        Me.GT_TotActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.GT_TotActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_TotActual.DataField = "HoursTotal"
        Me.GT_TotActual.Height = 0.15625!
        Me.GT_TotActual.Left = 8.250001!
        Me.GT_TotActual.Name = "GT_TotActual"
        Me.GT_TotActual.OutputFormat = resources.GetString("GT_TotActual.OutputFormat")
        Me.GT_TotActual.Style = "text-align: right"
        Me.GT_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_TotActual.Text = Nothing
        Me.GT_TotActual.Top = 0.062!
        Me.GT_TotActual.Width = 0.65!
        '
        'txtPercTot_GT
        '
        Me.txtPercTot_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtPercTot_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercTot_GT.Height = 0.15625!
        Me.txtPercTot_GT.Left = 8.900001!
        Me.txtPercTot_GT.Name = "txtPercTot_GT"
        Me.txtPercTot_GT.OutputFormat = resources.GetString("txtPercTot_GT.OutputFormat")
        Me.txtPercTot_GT.Style = "text-align: right"
        Me.txtPercTot_GT.Text = Nothing
        Me.txtPercTot_GT.Top = 0.062!
        Me.txtPercTot_GT.Width = 0.53125!
        '
        'TextBox75
        '
        Me.TextBox75.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.TextBox75.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox75.DataField = "CHVariance"
        Me.TextBox75.Height = 0.15625!
        Me.TextBox75.Left = 4.5875!
        Me.TextBox75.Name = "TextBox75"
        Me.TextBox75.OutputFormat = resources.GetString("TextBox75.OutputFormat")
        Me.TextBox75.Style = "text-align: right"
        Me.TextBox75.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox75.Text = Nothing
        Me.TextBox75.Top = 0.0625!
        Me.TextBox75.Width = 0.65!
        '
        'txtPlanPerc_GT
        '
        Me.txtPlanPerc_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.txtPlanPerc_GT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc_GT.DataField = ""
        Me.txtPlanPerc_GT.DistinctField = ""
        Me.txtPlanPerc_GT.Height = 0.15625!
        Me.txtPlanPerc_GT.Left = 9.438001!
        Me.txtPlanPerc_GT.Name = "txtPlanPerc_GT"
        Me.txtPlanPerc_GT.OutputFormat = resources.GetString("txtPlanPerc_GT.OutputFormat")
        Me.txtPlanPerc_GT.Style = "text-align: right"
        Me.txtPlanPerc_GT.SummaryGroup = ""
        Me.txtPlanPerc_GT.Text = Nothing
        Me.txtPlanPerc_GT.Top = 0.062!
        Me.txtPlanPerc_GT.Width = 0.53125!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox71, Me.TextBox6})
        Me.PageHeader.Height = 0.4375!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 2.225!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Plan"
        Me.Field2.Top = 0.25!
        Me.Field2.Width = 0.65!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 0.0!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = ""
        Me.Field7.Top = 0.25!
        Me.Field7.Width = 2.225!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 2.875!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Actual"
        Me.TextBox3.Top = 0.25!
        Me.TextBox3.Width = 0.65!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 3.525!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "% of Plan"
        Me.TextBox4.Top = 0.25!
        Me.TextBox4.Width = 0.5!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 2.225!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Billable Hours"
        Me.TextBox5.Top = 0.0625!
        Me.TextBox5.Width = 3.012!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 4.025!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "% of Total"
        Me.TextBox13.Top = 0.25!
        Me.TextBox13.Width = 0.5625!
        '
        'TextBox14
        '
        Me.TextBox14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 5.237!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "heading"
        Me.TextBox14.Text = "Plan"
        Me.TextBox14.Top = 0.25!
        Me.TextBox14.Width = 0.65!
        '
        'TextBox15
        '
        Me.TextBox15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Height = 0.15625!
        Me.TextBox15.Left = 5.887!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox15.Tag = "heading"
        Me.TextBox15.Text = "Actual"
        Me.TextBox15.Top = 0.25!
        Me.TextBox15.Width = 0.65!
        '
        'TextBox16
        '
        Me.TextBox16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Height = 0.15625!
        Me.TextBox16.Left = 6.537!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox16.Tag = "heading"
        Me.TextBox16.Text = "% of Plan"
        Me.TextBox16.Top = 0.25!
        Me.TextBox16.Width = 0.53125!
        '
        'TextBox17
        '
        Me.TextBox17.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Height = 0.15625!
        Me.TextBox17.Left = 5.237!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox17.Tag = "heading"
        Me.TextBox17.Text = "Non Billable Hours"
        Me.TextBox17.Top = 0.0625!
        Me.TextBox17.Width = 2.3625!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Height = 0.15625!
        Me.TextBox18.Left = 7.063501!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox18.Tag = "heading"
        Me.TextBox18.Text = "% of Total"
        Me.TextBox18.Top = 0.25!
        Me.TextBox18.Width = 0.53125!
        '
        'TextBox26
        '
        Me.TextBox26.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox26.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox26.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.Height = 0.15625!
        Me.TextBox26.Left = 7.6!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox26.Tag = "heading"
        Me.TextBox26.Text = "Plan"
        Me.TextBox26.Top = 0.2495!
        Me.TextBox26.Width = 0.65!
        '
        'TextBox27
        '
        Me.TextBox27.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.Height = 0.15625!
        Me.TextBox27.Left = 8.250001!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox27.Tag = "heading"
        Me.TextBox27.Text = "Actual"
        Me.TextBox27.Top = 0.2495!
        Me.TextBox27.Width = 0.65!
        '
        'TextBox28
        '
        Me.TextBox28.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.Height = 0.15625!
        Me.TextBox28.Left = 8.900001!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox28.Tag = "heading"
        Me.TextBox28.Text = "% of Plan"
        Me.TextBox28.Top = 0.2495!
        Me.TextBox28.Width = 0.53125!
        '
        'TextBox29
        '
        Me.TextBox29.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.Height = 0.15625!
        Me.TextBox29.Left = 7.6!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox29.Tag = "heading"
        Me.TextBox29.Text = "Total Hours"
        Me.TextBox29.Top = 0.062!
        Me.TextBox29.Width = 2.369!
        '
        'TextBox71
        '
        Me.TextBox71.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Height = 0.15625!
        Me.TextBox71.Left = 4.5875!
        Me.TextBox71.Name = "TextBox71"
        Me.TextBox71.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox71.Tag = "heading"
        Me.TextBox71.Text = "Variance"
        Me.TextBox71.Top = 0.25!
        Me.TextBox71.Width = 0.65!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 9.431001!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "Plan %"
        Me.TextBox6.Top = 0.249!
        Me.TextBox6.Width = 0.53125!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ghGroup2
        '
        Me.ghGroup2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.ghGroup2.DataField = ""
        Me.ghGroup2.Height = 0.1875!
        Me.ghGroup2.Name = "ghGroup2"
        Me.ghGroup2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader2
        '
        Me.txtHeader2.DataField = "OfficeName"
        Me.txtHeader2.DistinctField = ""
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtHeader2.SummaryGroup = ""
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 2.225!
        '
        'gfGroup2
        '
        Me.gfGroup2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.g2_CHPlan, Me.g2_CHActual, Me.g2_CHPercOfPlan, Me.g2_CHPercTotal, Me.g2_NCPlan, Me.g2_NCActual, Me.g2_NCHPercPlan, Me.g2_TotPlan, Me.g2_NCHPercTotal, Me.g2_TotActual, Me.g2_PercTot, Me.Line2, Me.g2_CHVariance, Me.txtFooter2, Me.g2_PlanPerc})
        Me.gfGroup2.Name = "gfGroup2"
        '
        'g2_CHPlan
        '
        Me.g2_CHPlan.DataField = "HoursPlanBillable"
        Me.g2_CHPlan.DistinctField = ""
        Me.g2_CHPlan.Height = 0.15625!
        Me.g2_CHPlan.Left = 2.225!
        Me.g2_CHPlan.Name = "g2_CHPlan"
        Me.g2_CHPlan.OutputFormat = resources.GetString("g2_CHPlan.OutputFormat")
        Me.g2_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g2_CHPlan.SummaryGroup = "ghGroup2"
        Me.g2_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_CHPlan.Text = Nothing
        Me.g2_CHPlan.Top = 0.0625!
        Me.g2_CHPlan.Width = 0.65!
        '
        'g2_CHActual
        '
        Me.g2_CHActual.DataField = "HoursBillable"
        Me.g2_CHActual.DistinctField = ""
        Me.g2_CHActual.Height = 0.15625!
        Me.g2_CHActual.Left = 2.875!
        Me.g2_CHActual.Name = "g2_CHActual"
        Me.g2_CHActual.OutputFormat = resources.GetString("g2_CHActual.OutputFormat")
        Me.g2_CHActual.Style = "text-align: right"
        Me.g2_CHActual.SummaryGroup = "ghGroup2"
        Me.g2_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_CHActual.Text = Nothing
        Me.g2_CHActual.Top = 0.0625!
        Me.g2_CHActual.Width = 0.65!
        '
        'g2_CHPercOfPlan
        '
        Me.g2_CHPercOfPlan.DataField = ""
        Me.g2_CHPercOfPlan.DistinctField = ""
        Me.g2_CHPercOfPlan.Height = 0.15625!
        Me.g2_CHPercOfPlan.Left = 3.525!
        Me.g2_CHPercOfPlan.Name = "g2_CHPercOfPlan"
        Me.g2_CHPercOfPlan.OutputFormat = resources.GetString("g2_CHPercOfPlan.OutputFormat")
        Me.g2_CHPercOfPlan.Style = "text-align: right"
        Me.g2_CHPercOfPlan.SummaryGroup = ""
        Me.g2_CHPercOfPlan.Text = Nothing
        Me.g2_CHPercOfPlan.Top = 0.0625!
        Me.g2_CHPercOfPlan.Width = 0.5!
        '
        'g2_CHPercTotal
        '
        Me.g2_CHPercTotal.DataField = ""
        Me.g2_CHPercTotal.DistinctField = ""
        Me.g2_CHPercTotal.Height = 0.15625!
        Me.g2_CHPercTotal.Left = 4.025!
        Me.g2_CHPercTotal.Name = "g2_CHPercTotal"
        Me.g2_CHPercTotal.OutputFormat = resources.GetString("g2_CHPercTotal.OutputFormat")
        Me.g2_CHPercTotal.Style = "text-align: right"
        Me.g2_CHPercTotal.SummaryGroup = ""
        Me.g2_CHPercTotal.Text = Nothing
        Me.g2_CHPercTotal.Top = 0.0625!
        Me.g2_CHPercTotal.Width = 0.5625!
        '
        'g2_NCPlan
        '
        Me.g2_NCPlan.DataField = ""
        Me.g2_NCPlan.DistinctField = ""
        Me.g2_NCPlan.Height = 0.15625!
        Me.g2_NCPlan.Left = 5.237!
        Me.g2_NCPlan.Name = "g2_NCPlan"
        Me.g2_NCPlan.OutputFormat = resources.GetString("g2_NCPlan.OutputFormat")
        Me.g2_NCPlan.Style = "text-align: right"
        Me.g2_NCPlan.SummaryGroup = ""
        Me.g2_NCPlan.Text = Nothing
        Me.g2_NCPlan.Top = 0.0625!
        Me.g2_NCPlan.Width = 0.65!
        '
        'g2_NCActual
        '
        Me.g2_NCActual.DataField = "=HoursTotal - HoursBillable"
        Me.g2_NCActual.DistinctField = ""
        Me.g2_NCActual.Height = 0.15625!
        Me.g2_NCActual.Left = 5.887!
        Me.g2_NCActual.Name = "g2_NCActual"
        Me.g2_NCActual.OutputFormat = resources.GetString("g2_NCActual.OutputFormat")
        Me.g2_NCActual.Style = "text-align: right"
        Me.g2_NCActual.SummaryGroup = "ghGroup2"
        Me.g2_NCActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_NCActual.Text = Nothing
        Me.g2_NCActual.Top = 0.0625!
        Me.g2_NCActual.Width = 0.65!
        '
        'g2_NCHPercPlan
        '
        Me.g2_NCHPercPlan.DataField = ""
        Me.g2_NCHPercPlan.DistinctField = ""
        Me.g2_NCHPercPlan.Height = 0.15625!
        Me.g2_NCHPercPlan.Left = 6.537!
        Me.g2_NCHPercPlan.Name = "g2_NCHPercPlan"
        Me.g2_NCHPercPlan.OutputFormat = resources.GetString("g2_NCHPercPlan.OutputFormat")
        Me.g2_NCHPercPlan.Style = "text-align: right"
        Me.g2_NCHPercPlan.SummaryGroup = ""
        Me.g2_NCHPercPlan.Text = Nothing
        Me.g2_NCHPercPlan.Top = 0.0625!
        Me.g2_NCHPercPlan.Width = 0.53125!
        '
        'g2_TotPlan
        '
        Me.g2_TotPlan.DataField = "HoursPlanAvailable"
        Me.g2_TotPlan.DistinctField = ""
        Me.g2_TotPlan.Height = 0.15625!
        Me.g2_TotPlan.Left = 7.6!
        Me.g2_TotPlan.Name = "g2_TotPlan"
        Me.g2_TotPlan.OutputFormat = resources.GetString("g2_TotPlan.OutputFormat")
        Me.g2_TotPlan.Style = "text-align: right"
        Me.g2_TotPlan.SummaryGroup = "ghGroup2"
        Me.g2_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_TotPlan.Text = Nothing
        Me.g2_TotPlan.Top = 0.062!
        Me.g2_TotPlan.Width = 0.65!
        '
        'g2_NCHPercTotal
        '
        Me.g2_NCHPercTotal.DataField = "HoursPlanAvailable"
        Me.g2_NCHPercTotal.DistinctField = ""
        Me.g2_NCHPercTotal.Height = 0.15625!
        Me.g2_NCHPercTotal.Left = 7.068!
        Me.g2_NCHPercTotal.Name = "g2_NCHPercTotal"
        Me.g2_NCHPercTotal.OutputFormat = resources.GetString("g2_NCHPercTotal.OutputFormat")
        Me.g2_NCHPercTotal.Style = "text-align: right"
        Me.g2_NCHPercTotal.SummaryGroup = "ghGroup2"
        Me.g2_NCHPercTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_NCHPercTotal.Text = Nothing
        Me.g2_NCHPercTotal.Top = 0.062!
        Me.g2_NCHPercTotal.Width = 0.53125!
        '
        'g2_TotActual
        '
        Me.g2_TotActual.DataField = "HoursTotal"
        Me.g2_TotActual.DistinctField = ""
        Me.g2_TotActual.Height = 0.15625!
        Me.g2_TotActual.Left = 8.250001!
        Me.g2_TotActual.Name = "g2_TotActual"
        Me.g2_TotActual.OutputFormat = resources.GetString("g2_TotActual.OutputFormat")
        Me.g2_TotActual.Style = "text-align: right"
        Me.g2_TotActual.SummaryGroup = "ghGroup2"
        Me.g2_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_TotActual.Text = Nothing
        Me.g2_TotActual.Top = 0.062!
        Me.g2_TotActual.Width = 0.65!
        '
        'g2_PercTot
        '
        Me.g2_PercTot.DataField = ""
        Me.g2_PercTot.DistinctField = ""
        Me.g2_PercTot.Height = 0.15625!
        Me.g2_PercTot.Left = 8.900001!
        Me.g2_PercTot.Name = "g2_PercTot"
        Me.g2_PercTot.OutputFormat = resources.GetString("g2_PercTot.OutputFormat")
        Me.g2_PercTot.Style = "text-align: right"
        Me.g2_PercTot.SummaryGroup = ""
        Me.g2_PercTot.Text = Nothing
        Me.g2_PercTot.Top = 0.062!
        Me.g2_PercTot.Width = 0.53125!
        '
        'Line2
        '
        Me.Line2.Height = 0.0004305597!
        Me.Line2.Left = 2.088!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.02256944!
        Me.Line2.Width = 7.874001!
        Me.Line2.X1 = 2.088!
        Me.Line2.X2 = 9.962001!
        Me.Line2.Y1 = 0.02256944!
        Me.Line2.Y2 = 0.023!
        '
        'g2_CHVariance
        '
        Me.g2_CHVariance.DataField = "CHVariance"
        Me.g2_CHVariance.DistinctField = ""
        Me.g2_CHVariance.Height = 0.15625!
        Me.g2_CHVariance.Left = 4.5875!
        Me.g2_CHVariance.Name = "g2_CHVariance"
        Me.g2_CHVariance.OutputFormat = resources.GetString("g2_CHVariance.OutputFormat")
        Me.g2_CHVariance.Style = "text-align: right"
        Me.g2_CHVariance.SummaryGroup = "ghGroup2"
        Me.g2_CHVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2_CHVariance.Text = Nothing
        Me.g2_CHVariance.Top = 0.0625!
        Me.g2_CHVariance.Width = 0.65!
        '
        'txtFooter2
        '
        Me.txtFooter2.DataField = ""
        Me.txtFooter2.DistinctField = ""
        Me.txtFooter2.Height = 0.15625!
        Me.txtFooter2.Left = 0.0!
        Me.txtFooter2.Name = "txtFooter2"
        Me.txtFooter2.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter2.SummaryGroup = ""
        Me.txtFooter2.Text = Nothing
        Me.txtFooter2.Top = 0.0625!
        Me.txtFooter2.Width = 2.225!
        '
        'g2_PlanPerc
        '
        Me.g2_PlanPerc.DataField = ""
        Me.g2_PlanPerc.DistinctField = ""
        Me.g2_PlanPerc.Height = 0.15625!
        Me.g2_PlanPerc.Left = 9.431001!
        Me.g2_PlanPerc.Name = "g2_PlanPerc"
        Me.g2_PlanPerc.OutputFormat = resources.GetString("g2_PlanPerc.OutputFormat")
        Me.g2_PlanPerc.Style = "text-align: right"
        Me.g2_PlanPerc.SummaryGroup = ""
        Me.g2_PlanPerc.Text = Nothing
        Me.g2_PlanPerc.Top = 0.062!
        Me.g2_PlanPerc.Width = 0.53125!
        '
        'ghGroup1
        '
        Me.ghGroup1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.ghGroup1.DataField = ""
        Me.ghGroup1.Height = 0.1875!
        Me.ghGroup1.Name = "ghGroup1"
        Me.ghGroup1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader1
        '
        Me.txtHeader1.DataField = ""
        Me.txtHeader1.DistinctField = ""
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtHeader1.SummaryGroup = ""
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 2.225!
        '
        'ghGroup3
        '
        Me.ghGroup3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.ghGroup3.DataField = "DepartmentKey"
        Me.ghGroup3.Height = 0.1875!
        Me.ghGroup3.Name = "ghGroup3"
        Me.ghGroup3.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader3
        '
        Me.txtHeader3.DataField = ""
        Me.txtHeader3.DistinctField = ""
        Me.txtHeader3.Height = 0.15625!
        Me.txtHeader3.Left = 0.0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtHeader3.SummaryGroup = ""
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0.0!
        Me.txtHeader3.Width = 2.225!
        '
        'gfGroup3
        '
        Me.gfGroup3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1, Me.g3_CHPlan, Me.g3_CHActual, Me.g3_TotPlan, Me.g3_TotActual, Me.g3_CHVariance, Me.txtFooter3, Me.g3_CHPercOfPlan, Me.g3_CHPercTot, Me.g3_NCPlan, Me.g3_NCActual, Me.g3_NCPercPlan, Me.g3_NCPercTotal, Me.g3_PercTot, Me.g3_PlanPerc})
        Me.gfGroup3.Name = "gfGroup3"
        '
        'Line1
        '
        Me.Line1.Height = 0.0004305597!
        Me.Line1.Left = 2.072!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.02256944!
        Me.Line1.Width = 7.890001!
        Me.Line1.X1 = 2.072!
        Me.Line1.X2 = 9.962001!
        Me.Line1.Y1 = 0.02256944!
        Me.Line1.Y2 = 0.023!
        '
        'g3_CHPlan
        '
        Me.g3_CHPlan.DataField = "HoursPlanBillable"
        Me.g3_CHPlan.DistinctField = ""
        Me.g3_CHPlan.Height = 0.15625!
        Me.g3_CHPlan.Left = 2.225!
        Me.g3_CHPlan.Name = "g3_CHPlan"
        Me.g3_CHPlan.OutputFormat = resources.GetString("g3_CHPlan.OutputFormat")
        Me.g3_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g3_CHPlan.SummaryGroup = "ghGroup3"
        Me.g3_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_CHPlan.Text = Nothing
        Me.g3_CHPlan.Top = 0.062!
        Me.g3_CHPlan.Width = 0.6499999!
        '
        'g3_CHActual
        '
        Me.g3_CHActual.DataField = "HoursBillable"
        Me.g3_CHActual.DistinctField = ""
        Me.g3_CHActual.Height = 0.15625!
        Me.g3_CHActual.Left = 2.875!
        Me.g3_CHActual.Name = "g3_CHActual"
        Me.g3_CHActual.OutputFormat = resources.GetString("g3_CHActual.OutputFormat")
        Me.g3_CHActual.Style = "color: #000000; text-align: right"
        Me.g3_CHActual.SummaryGroup = "ghGroup3"
        Me.g3_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_CHActual.Text = Nothing
        Me.g3_CHActual.Top = 0.062!
        Me.g3_CHActual.Width = 0.6499999!
        '
        'g3_TotPlan
        '
        Me.g3_TotPlan.DataField = "HoursPlanAvailable"
        Me.g3_TotPlan.DistinctField = ""
        Me.g3_TotPlan.Height = 0.15625!
        Me.g3_TotPlan.Left = 7.6!
        Me.g3_TotPlan.Name = "g3_TotPlan"
        Me.g3_TotPlan.OutputFormat = resources.GetString("g3_TotPlan.OutputFormat")
        Me.g3_TotPlan.Style = "color: #000000; text-align: right"
        Me.g3_TotPlan.SummaryGroup = "ghGroup3"
        Me.g3_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_TotPlan.Text = Nothing
        Me.g3_TotPlan.Top = 0.062!
        Me.g3_TotPlan.Width = 0.6499999!
        '
        'g3_TotActual
        '
        Me.g3_TotActual.DataField = "HoursTotal"
        Me.g3_TotActual.DistinctField = ""
        Me.g3_TotActual.Height = 0.15625!
        Me.g3_TotActual.Left = 8.25!
        Me.g3_TotActual.Name = "g3_TotActual"
        Me.g3_TotActual.OutputFormat = resources.GetString("g3_TotActual.OutputFormat")
        Me.g3_TotActual.Style = "color: #000000; text-align: right"
        Me.g3_TotActual.SummaryGroup = "ghGroup3"
        Me.g3_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_TotActual.Text = Nothing
        Me.g3_TotActual.Top = 0.062!
        Me.g3_TotActual.Width = 0.6499999!
        '
        'g3_CHVariance
        '
        Me.g3_CHVariance.DataField = "CHVariance"
        Me.g3_CHVariance.DistinctField = ""
        Me.g3_CHVariance.Height = 0.15625!
        Me.g3_CHVariance.Left = 4.587!
        Me.g3_CHVariance.Name = "g3_CHVariance"
        Me.g3_CHVariance.OutputFormat = resources.GetString("g3_CHVariance.OutputFormat")
        Me.g3_CHVariance.Style = "color: #000000; text-align: right"
        Me.g3_CHVariance.SummaryGroup = "ghGroup3"
        Me.g3_CHVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_CHVariance.Text = Nothing
        Me.g3_CHVariance.Top = 0.062!
        Me.g3_CHVariance.Width = 0.6500001!
        '
        'txtFooter3
        '
        Me.txtFooter3.DataField = ""
        Me.txtFooter3.DistinctField = ""
        Me.txtFooter3.Height = 0.15625!
        Me.txtFooter3.Left = 0.0!
        Me.txtFooter3.Name = "txtFooter3"
        Me.txtFooter3.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter3.SummaryGroup = ""
        Me.txtFooter3.Text = Nothing
        Me.txtFooter3.Top = 0.062!
        Me.txtFooter3.Width = 2.225!
        '
        'g3_CHPercOfPlan
        '
        Me.g3_CHPercOfPlan.DataField = ""
        Me.g3_CHPercOfPlan.DistinctField = ""
        Me.g3_CHPercOfPlan.Height = 0.15625!
        Me.g3_CHPercOfPlan.Left = 3.525!
        Me.g3_CHPercOfPlan.Name = "g3_CHPercOfPlan"
        Me.g3_CHPercOfPlan.OutputFormat = resources.GetString("g3_CHPercOfPlan.OutputFormat")
        Me.g3_CHPercOfPlan.Style = "color: #000000; text-align: right"
        Me.g3_CHPercOfPlan.SummaryGroup = ""
        Me.g3_CHPercOfPlan.Text = Nothing
        Me.g3_CHPercOfPlan.Top = 0.047!
        Me.g3_CHPercOfPlan.Width = 0.5!
        '
        'g3_CHPercTot
        '
        Me.g3_CHPercTot.DataField = ""
        Me.g3_CHPercTot.DistinctField = ""
        Me.g3_CHPercTot.Height = 0.15625!
        Me.g3_CHPercTot.Left = 4.025!
        Me.g3_CHPercTot.Name = "g3_CHPercTot"
        Me.g3_CHPercTot.OutputFormat = resources.GetString("g3_CHPercTot.OutputFormat")
        Me.g3_CHPercTot.Style = "color: #000000; text-align: right"
        Me.g3_CHPercTot.SummaryGroup = ""
        Me.g3_CHPercTot.Text = Nothing
        Me.g3_CHPercTot.Top = 0.062!
        Me.g3_CHPercTot.Width = 0.5625!
        '
        'g3_NCPlan
        '
        Me.g3_NCPlan.DataField = ""
        Me.g3_NCPlan.DistinctField = ""
        Me.g3_NCPlan.Height = 0.15625!
        Me.g3_NCPlan.Left = 5.237!
        Me.g3_NCPlan.Name = "g3_NCPlan"
        Me.g3_NCPlan.OutputFormat = resources.GetString("g3_NCPlan.OutputFormat")
        Me.g3_NCPlan.Style = "color: #000000; text-align: right"
        Me.g3_NCPlan.SummaryGroup = ""
        Me.g3_NCPlan.Text = Nothing
        Me.g3_NCPlan.Top = 0.047!
        Me.g3_NCPlan.Width = 0.6499999!
        '
        'g3_NCActual
        '
        Me.g3_NCActual.DataField = "=HoursTotal - HoursBillable"
        Me.g3_NCActual.DistinctField = ""
        Me.g3_NCActual.Height = 0.15625!
        Me.g3_NCActual.Left = 5.888!
        Me.g3_NCActual.Name = "g3_NCActual"
        Me.g3_NCActual.OutputFormat = resources.GetString("g3_NCActual.OutputFormat")
        Me.g3_NCActual.Style = "color: #000000; text-align: right"
        Me.g3_NCActual.SummaryGroup = "ghGroup3"
        Me.g3_NCActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_NCActual.Text = Nothing
        Me.g3_NCActual.Top = 0.047!
        Me.g3_NCActual.Width = 0.6499999!
        '
        'g3_NCPercPlan
        '
        Me.g3_NCPercPlan.DataField = ""
        Me.g3_NCPercPlan.DistinctField = ""
        Me.g3_NCPercPlan.Height = 0.15625!
        Me.g3_NCPercPlan.Left = 6.537!
        Me.g3_NCPercPlan.Name = "g3_NCPercPlan"
        Me.g3_NCPercPlan.OutputFormat = resources.GetString("g3_NCPercPlan.OutputFormat")
        Me.g3_NCPercPlan.Style = "color: #000000; text-align: right"
        Me.g3_NCPercPlan.SummaryGroup = ""
        Me.g3_NCPercPlan.Text = Nothing
        Me.g3_NCPercPlan.Top = 0.047!
        Me.g3_NCPercPlan.Width = 0.53125!
        '
        'g3_NCPercTotal
        '
        Me.g3_NCPercTotal.DataField = "HoursPlanAvailable"
        Me.g3_NCPercTotal.DistinctField = ""
        Me.g3_NCPercTotal.Height = 0.15625!
        Me.g3_NCPercTotal.Left = 7.069!
        Me.g3_NCPercTotal.Name = "g3_NCPercTotal"
        Me.g3_NCPercTotal.OutputFormat = resources.GetString("g3_NCPercTotal.OutputFormat")
        Me.g3_NCPercTotal.Style = "color: #000000; text-align: right"
        Me.g3_NCPercTotal.SummaryGroup = "ghGroup3"
        Me.g3_NCPercTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3_NCPercTotal.Text = Nothing
        Me.g3_NCPercTotal.Top = 0.047!
        Me.g3_NCPercTotal.Width = 0.53125!
        '
        'g3_PercTot
        '
        Me.g3_PercTot.DataField = ""
        Me.g3_PercTot.DistinctField = ""
        Me.g3_PercTot.Height = 0.15625!
        Me.g3_PercTot.Left = 8.900001!
        Me.g3_PercTot.Name = "g3_PercTot"
        Me.g3_PercTot.OutputFormat = resources.GetString("g3_PercTot.OutputFormat")
        Me.g3_PercTot.Style = "color: #000000; text-align: right"
        Me.g3_PercTot.SummaryGroup = ""
        Me.g3_PercTot.Text = Nothing
        Me.g3_PercTot.Top = 0.047!
        Me.g3_PercTot.Width = 0.53125!
        '
        'g3_PlanPerc
        '
        Me.g3_PlanPerc.DataField = ""
        Me.g3_PlanPerc.DistinctField = ""
        Me.g3_PlanPerc.Height = 0.15625!
        Me.g3_PlanPerc.Left = 9.431001!
        Me.g3_PlanPerc.Name = "g3_PlanPerc"
        Me.g3_PlanPerc.OutputFormat = resources.GetString("g3_PlanPerc.OutputFormat")
        Me.g3_PlanPerc.Style = "color: #000000; text-align: right"
        Me.g3_PlanPerc.SummaryGroup = ""
        Me.g3_PlanPerc.Text = Nothing
        Me.g3_PlanPerc.Top = 0.047!
        Me.g3_PlanPerc.Width = 0.53125!
        '
        'gfGroup1
        '
        Dim Line3 As New GrapeCity.ActiveReports.SectionReportModel.Line()
        Line3.Height = 0.0004305597!
        Line3.Left = 2.072!
        Line3.LineWeight = 1.0!
        Line3.Name = "Line3"
        Line3.Top = 0.02256944!
        Line3.Width = 7.890001!
        Line3.X1 = 2.072!
        Line3.X2 = 9.962001!
        Line3.Y1 = 0.02256944!
        Line3.Y2 = 0.023!
        Me.gfGroup1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Line3, Me.g1_CHPlan, Me.txtFooter1, Me.g1_CHActual, Me.g1_CHPercOfPlan, Me.g1_CHPercTot, Me.g1_CHVariance, Me.g1_NCPlan, Me.g1_NCActual, Me.g1_NCPercPlan, Me.g1_NCPercTot, Me.g1_TotPlan, Me.g1_TotActual, Me.g1_PercTot, Me.g1_PlanPerc})
        Me.gfGroup1.Height = 0.25025!
        Me.gfGroup1.Name = "gfGroup1"
        '
        'g1_CHPlan
        '
        Me.g1_CHPlan.DataField = "HoursPlanBillable"
        Me.g1_CHPlan.DistinctField = ""
        Me.g1_CHPlan.Height = 0.15625!
        Me.g1_CHPlan.Left = 2.225!
        Me.g1_CHPlan.Name = "g1_CHPlan"
        Me.g1_CHPlan.OutputFormat = resources.GetString("g1_CHPlan.OutputFormat")
        Me.g1_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g1_CHPlan.SummaryGroup = "ghGroup1"
        Me.g1_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_CHPlan.Text = Nothing
        Me.g1_CHPlan.Top = 0.094!
        Me.g1_CHPlan.Width = 0.6499999!
        '
        'txtFooter1
        '
        Me.txtFooter1.DataField = ""
        Me.txtFooter1.DistinctField = ""
        Me.txtFooter1.Height = 0.15625!
        Me.txtFooter1.Left = 0.0!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter1.SummaryGroup = ""
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0.062!
        Me.txtFooter1.Width = 2.225!
        '
        'g1_CHActual
        '
        Me.g1_CHActual.DataField = "HoursBillable"
        Me.g1_CHActual.DistinctField = ""
        Me.g1_CHActual.Height = 0.15625!
        Me.g1_CHActual.Left = 2.9!
        Me.g1_CHActual.Name = "g1_CHActual"
        Me.g1_CHActual.OutputFormat = resources.GetString("g1_CHActual.OutputFormat")
        Me.g1_CHActual.Style = "text-align: right"
        Me.g1_CHActual.SummaryGroup = "ghGroup1"
        Me.g1_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_CHActual.Text = Nothing
        Me.g1_CHActual.Top = 0.062!
        Me.g1_CHActual.Width = 0.6499999!
        '
        'g1_CHPercOfPlan
        '
        Me.g1_CHPercOfPlan.DataField = ""
        Me.g1_CHPercOfPlan.DistinctField = ""
        Me.g1_CHPercOfPlan.Height = 0.15625!
        Me.g1_CHPercOfPlan.Left = 3.525!
        Me.g1_CHPercOfPlan.Name = "g1_CHPercOfPlan"
        Me.g1_CHPercOfPlan.OutputFormat = resources.GetString("g1_CHPercOfPlan.OutputFormat")
        Me.g1_CHPercOfPlan.Style = "text-align: right"
        Me.g1_CHPercOfPlan.SummaryGroup = ""
        Me.g1_CHPercOfPlan.Text = Nothing
        Me.g1_CHPercOfPlan.Top = 0.047!
        Me.g1_CHPercOfPlan.Width = 0.5!
        '
        'g1_CHPercTot
        '
        Me.g1_CHPercTot.DataField = ""
        Me.g1_CHPercTot.DistinctField = ""
        Me.g1_CHPercTot.Height = 0.15625!
        Me.g1_CHPercTot.Left = 4.025!
        Me.g1_CHPercTot.Name = "g1_CHPercTot"
        Me.g1_CHPercTot.OutputFormat = resources.GetString("g1_CHPercTot.OutputFormat")
        Me.g1_CHPercTot.Style = "text-align: right"
        Me.g1_CHPercTot.SummaryGroup = ""
        Me.g1_CHPercTot.Text = Nothing
        Me.g1_CHPercTot.Top = 0.047!
        Me.g1_CHPercTot.Width = 0.5625!
        '
        'g1_CHVariance
        '
        Me.g1_CHVariance.DataField = "CHVariance"
        Me.g1_CHVariance.DistinctField = ""
        Me.g1_CHVariance.Height = 0.15625!
        Me.g1_CHVariance.Left = 4.587!
        Me.g1_CHVariance.Name = "g1_CHVariance"
        Me.g1_CHVariance.OutputFormat = resources.GetString("g1_CHVariance.OutputFormat")
        Me.g1_CHVariance.Style = "text-align: right"
        Me.g1_CHVariance.SummaryGroup = "ghGroup1"
        Me.g1_CHVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_CHVariance.Text = Nothing
        Me.g1_CHVariance.Top = 0.047!
        Me.g1_CHVariance.Width = 0.6499999!
        '
        'g1_NCPlan
        '
        Me.g1_NCPlan.DataField = ""
        Me.g1_NCPlan.DistinctField = ""
        Me.g1_NCPlan.Height = 0.15625!
        Me.g1_NCPlan.Left = 5.237!
        Me.g1_NCPlan.Name = "g1_NCPlan"
        Me.g1_NCPlan.OutputFormat = resources.GetString("g1_NCPlan.OutputFormat")
        Me.g1_NCPlan.Style = "text-align: right"
        Me.g1_NCPlan.SummaryGroup = ""
        Me.g1_NCPlan.Text = Nothing
        Me.g1_NCPlan.Top = 0.047!
        Me.g1_NCPlan.Width = 0.6499999!
        '
        'g1_NCActual
        '
        Me.g1_NCActual.DataField = "=HoursTotal - HoursBillable"
        Me.g1_NCActual.DistinctField = ""
        Me.g1_NCActual.Height = 0.15625!
        Me.g1_NCActual.Left = 5.887!
        Me.g1_NCActual.Name = "g1_NCActual"
        Me.g1_NCActual.OutputFormat = resources.GetString("g1_NCActual.OutputFormat")
        Me.g1_NCActual.Style = "text-align: right"
        Me.g1_NCActual.SummaryGroup = "ghGroup1"
        Me.g1_NCActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_NCActual.Text = Nothing
        Me.g1_NCActual.Top = 0.047!
        Me.g1_NCActual.Width = 0.6499999!
        '
        'g1_NCPercPlan
        '
        Me.g1_NCPercPlan.DataField = ""
        Me.g1_NCPercPlan.DistinctField = ""
        Me.g1_NCPercPlan.Height = 0.15625!
        Me.g1_NCPercPlan.Left = 6.537!
        Me.g1_NCPercPlan.Name = "g1_NCPercPlan"
        Me.g1_NCPercPlan.OutputFormat = resources.GetString("g1_NCPercPlan.OutputFormat")
        Me.g1_NCPercPlan.Style = "text-align: right"
        Me.g1_NCPercPlan.SummaryGroup = ""
        Me.g1_NCPercPlan.Text = Nothing
        Me.g1_NCPercPlan.Top = 0.047!
        Me.g1_NCPercPlan.Width = 0.53125!
        '
        'g1_NCPercTot
        '
        Me.g1_NCPercTot.DataField = "HoursPlanAvailable"
        Me.g1_NCPercTot.DistinctField = ""
        Me.g1_NCPercTot.Height = 0.15625!
        Me.g1_NCPercTot.Left = 7.068!
        Me.g1_NCPercTot.Name = "g1_NCPercTot"
        Me.g1_NCPercTot.OutputFormat = resources.GetString("g1_NCPercTot.OutputFormat")
        Me.g1_NCPercTot.Style = "text-align: right"
        Me.g1_NCPercTot.SummaryGroup = "ghGroup1"
        Me.g1_NCPercTot.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_NCPercTot.Text = Nothing
        Me.g1_NCPercTot.Top = 0.047!
        Me.g1_NCPercTot.Width = 0.53125!
        '
        'g1_TotPlan
        '
        Me.g1_TotPlan.DataField = "HoursPlanAvailable"
        Me.g1_TotPlan.DistinctField = ""
        Me.g1_TotPlan.Height = 0.15625!
        Me.g1_TotPlan.Left = 7.599!
        Me.g1_TotPlan.Name = "g1_TotPlan"
        Me.g1_TotPlan.OutputFormat = resources.GetString("g1_TotPlan.OutputFormat")
        Me.g1_TotPlan.Style = "text-align: right"
        Me.g1_TotPlan.SummaryGroup = "ghGroup1"
        Me.g1_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_TotPlan.Text = Nothing
        Me.g1_TotPlan.Top = 0.047!
        Me.g1_TotPlan.Width = 0.6499999!
        '
        'g1_TotActual
        '
        Me.g1_TotActual.DataField = "HoursTotal"
        Me.g1_TotActual.DistinctField = ""
        Me.g1_TotActual.Height = 0.15625!
        Me.g1_TotActual.Left = 8.25!
        Me.g1_TotActual.Name = "g1_TotActual"
        Me.g1_TotActual.OutputFormat = resources.GetString("g1_TotActual.OutputFormat")
        Me.g1_TotActual.Style = "text-align: right"
        Me.g1_TotActual.SummaryGroup = "ghGroup1"
        Me.g1_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1_TotActual.Text = Nothing
        Me.g1_TotActual.Top = 0.047!
        Me.g1_TotActual.Width = 0.6499999!
        '
        'g1_PercTot
        '
        Me.g1_PercTot.DataField = ""
        Me.g1_PercTot.DistinctField = ""
        Me.g1_PercTot.Height = 0.15625!
        Me.g1_PercTot.Left = 8.900001!
        Me.g1_PercTot.Name = "g1_PercTot"
        Me.g1_PercTot.OutputFormat = resources.GetString("g1_PercTot.OutputFormat")
        Me.g1_PercTot.Style = "text-align: right"
        Me.g1_PercTot.SummaryGroup = ""
        Me.g1_PercTot.Text = Nothing
        Me.g1_PercTot.Top = 0.047!
        Me.g1_PercTot.Width = 0.53125!
        '
        'g1_PlanPerc
        '
        Me.g1_PlanPerc.DataField = ""
        Me.g1_PlanPerc.DistinctField = ""
        Me.g1_PlanPerc.Height = 0.15625!
        Me.g1_PlanPerc.Left = 9.431001!
        Me.g1_PlanPerc.Name = "g1_PlanPerc"
        Me.g1_PlanPerc.OutputFormat = resources.GetString("g1_PlanPerc.OutputFormat")
        Me.g1_PlanPerc.Style = "text-align: right"
        Me.g1_PlanPerc.SummaryGroup = ""
        Me.g1_PlanPerc.Text = Nothing
        Me.g1_PlanPerc.Top = 0.047!
        Me.g1_PlanPerc.Width = 0.53125!
        '
        'rptBillableSummary
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.969251!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.ghGroup1)
        Me.Sections.Add(Me.ghGroup2)
        Me.Sections.Add(Me.ghGroup3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.gfGroup3)
        Me.Sections.Add(Me.gfGroup2)
        Me.Sections.Add(Me.gfGroup1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size" &
            ": 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size" &
            ": 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPlanChargeable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanNonChargeable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox72, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox75, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_CHPercOfPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_CHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_NCHPercPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_NCHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_PercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_CHVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2_PlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_CHVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_CHPercOfPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_CHPercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_NCPercPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_NCPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_PercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3_PlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_CHPercOfPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_CHPercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_CHVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_NCPercPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_NCPercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_PercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1_PlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

End Class
End Namespace
