Namespace Reports.StandardReports
Partial Public Class rptChargeabilitySummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public UseOffice As Boolean = False
    Private WithEvents txtPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPlanPerc_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPlanPerc_O As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPlanPerc_D As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public UseDepartment As Boolean = False
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents ghOffice As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents ghDepartment As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents gfDepartment As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents gfOffice As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox71 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanChargeable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHoursBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercOfPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanNonChargeable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox72 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercOfPlan_D As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercTotal_D As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercPlan_D As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercTotal_D As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private D_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercTot_D As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private TextBox73 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox76 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercOfPlan_O As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercTotal_O As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercPlan_O As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercTotal_O As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private O_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercTot_O As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private TextBox74 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox77 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_CHPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_CHActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercOfPlan_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCHPercTotal_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercPlan_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNCHPercTotal_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private GT_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPercTot_GT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox75 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptChargeabilitySummary))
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
        Me.ghOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.O_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.O_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercOfPlan_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercTotal_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.O_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.O_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercPlan_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.O_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercTotal_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.O_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercTot_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox74 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox77 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.D_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercOfPlan_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCHPercTotal_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_NCActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercPlan_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNCHPercTotal_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercTot_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox73 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox76 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox74, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox73, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc_D, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.txtName.DataField = "UserName"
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
        Me.GT_CHPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.GT_CHActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtCHPercOfPlan_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtCHPercTotal_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.GT_NCPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.GT_NCActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtNCHPercPlan_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtNCHPercTotal_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.GT_TotPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.GT_TotActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtPercTot_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.TextBox75.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.txtPlanPerc_GT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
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
        Me.Field7.Text = "Person"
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
        Me.TextBox5.Text = "Chargeable Hours"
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
        Me.TextBox17.Text = "Non Chargeable Hours"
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
        'ghOffice
        '
        Me.ghOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox2})
        Me.ghOffice.DataField = "OfficeKey"
        Me.ghOffice.Height = 0.1875!
        Me.ghOffice.Name = "ghOffice"
        Me.ghOffice.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "OfficeName"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 2.225!
        '
        'gfOffice
        '
        Me.gfOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.O_CHPlan, Me.O_CHActual, Me.txtCHPercOfPlan_O, Me.txtCHPercTotal_O, Me.O_NCPlan, Me.O_NCActual, Me.txtNCHPercPlan_O, Me.O_TotPlan, Me.txtNCHPercTotal_O, Me.O_TotActual, Me.txtPercTot_O, Me.Line2, Me.TextBox74, Me.TextBox77, Me.txtPlanPerc_O})
        Me.gfOffice.Name = "gfOffice"
        '
        'O_CHPlan
        '
        Me.O_CHPlan.DataField = "HoursPlanBillable"
        Me.O_CHPlan.Height = 0.15625!
        Me.O_CHPlan.Left = 2.225!
        Me.O_CHPlan.Name = "O_CHPlan"
        Me.O_CHPlan.OutputFormat = resources.GetString("O_CHPlan.OutputFormat")
        Me.O_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.O_CHPlan.SummaryGroup = "ghOffice"
        Me.O_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.O_CHPlan.Text = Nothing
        Me.O_CHPlan.Top = 0.0625!
        Me.O_CHPlan.Width = 0.65!
        '
        'O_CHActual
        '
        Me.O_CHActual.DataField = "HoursBillable"
        Me.O_CHActual.Height = 0.15625!
        Me.O_CHActual.Left = 2.875!
        Me.O_CHActual.Name = "O_CHActual"
        Me.O_CHActual.OutputFormat = resources.GetString("O_CHActual.OutputFormat")
        Me.O_CHActual.Style = "text-align: right"
        Me.O_CHActual.SummaryGroup = "ghOffice"
        Me.O_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.O_CHActual.Text = Nothing
        Me.O_CHActual.Top = 0.0625!
        Me.O_CHActual.Width = 0.65!
        '
        'txtCHPercOfPlan_O
        '
        Me.txtCHPercOfPlan_O.Height = 0.15625!
        Me.txtCHPercOfPlan_O.Left = 3.525!
        Me.txtCHPercOfPlan_O.Name = "txtCHPercOfPlan_O"
        Me.txtCHPercOfPlan_O.OutputFormat = resources.GetString("txtCHPercOfPlan_O.OutputFormat")
        Me.txtCHPercOfPlan_O.Style = "text-align: right"
        Me.txtCHPercOfPlan_O.Text = Nothing
        Me.txtCHPercOfPlan_O.Top = 0.0625!
        Me.txtCHPercOfPlan_O.Width = 0.5!
        '
        'txtCHPercTotal_O
        '
        Me.txtCHPercTotal_O.Height = 0.15625!
        Me.txtCHPercTotal_O.Left = 4.025!
        Me.txtCHPercTotal_O.Name = "txtCHPercTotal_O"
        Me.txtCHPercTotal_O.OutputFormat = resources.GetString("txtCHPercTotal_O.OutputFormat")
        Me.txtCHPercTotal_O.Style = "text-align: right"
        Me.txtCHPercTotal_O.Text = Nothing
        Me.txtCHPercTotal_O.Top = 0.0625!
        Me.txtCHPercTotal_O.Width = 0.5625!
        '
        'O_NCPlan
        '
        Me.O_NCPlan.Height = 0.15625!
        Me.O_NCPlan.Left = 5.237!
        Me.O_NCPlan.Name = "O_NCPlan"
        Me.O_NCPlan.OutputFormat = resources.GetString("O_NCPlan.OutputFormat")
        Me.O_NCPlan.Style = "text-align: right"
        Me.O_NCPlan.Text = Nothing
        Me.O_NCPlan.Top = 0.0625!
        Me.O_NCPlan.Width = 0.65!
        '
        'O_NCActual
        '
        Me.O_NCActual.DataField = "=HoursTotal - HoursBillable"
        Me.O_NCActual.Height = 0.15625!
        Me.O_NCActual.Left = 5.887!
        Me.O_NCActual.Name = "O_NCActual"
        Me.O_NCActual.OutputFormat = resources.GetString("O_NCActual.OutputFormat")
        Me.O_NCActual.Style = "text-align: right"
        Me.O_NCActual.SummaryGroup = "ghOffice"
        Me.O_NCActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.O_NCActual.Text = Nothing
        Me.O_NCActual.Top = 0.0625!
        Me.O_NCActual.Width = 0.65!
        '
        'txtNCHPercPlan_O
        '
        Me.txtNCHPercPlan_O.Height = 0.15625!
        Me.txtNCHPercPlan_O.Left = 6.537!
        Me.txtNCHPercPlan_O.Name = "txtNCHPercPlan_O"
        Me.txtNCHPercPlan_O.OutputFormat = resources.GetString("txtNCHPercPlan_O.OutputFormat")
        Me.txtNCHPercPlan_O.Style = "text-align: right"
        Me.txtNCHPercPlan_O.Text = Nothing
        Me.txtNCHPercPlan_O.Top = 0.0625!
        Me.txtNCHPercPlan_O.Width = 0.53125!
        '
        'O_TotPlan
        '
        Me.O_TotPlan.DataField = "HoursPlanAvailable"
        Me.O_TotPlan.Height = 0.15625!
        Me.O_TotPlan.Left = 7.6!
        Me.O_TotPlan.Name = "O_TotPlan"
        Me.O_TotPlan.OutputFormat = resources.GetString("O_TotPlan.OutputFormat")
        Me.O_TotPlan.Style = "text-align: right"
        Me.O_TotPlan.SummaryGroup = "ghOffice"
        Me.O_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.O_TotPlan.Text = Nothing
        Me.O_TotPlan.Top = 0.062!
        Me.O_TotPlan.Width = 0.65!
        '
        'txtNCHPercTotal_O
        '
        Me.txtNCHPercTotal_O.DataField = "HoursPlanAvailable"
        Me.txtNCHPercTotal_O.Height = 0.15625!
        Me.txtNCHPercTotal_O.Left = 7.063501!
        Me.txtNCHPercTotal_O.Name = "txtNCHPercTotal_O"
        Me.txtNCHPercTotal_O.OutputFormat = resources.GetString("txtNCHPercTotal_O.OutputFormat")
        Me.txtNCHPercTotal_O.Style = "text-align: right"
        Me.txtNCHPercTotal_O.SummaryGroup = "ghOffice"
        Me.txtNCHPercTotal_O.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtNCHPercTotal_O.Text = Nothing
        Me.txtNCHPercTotal_O.Top = 0.0625!
        Me.txtNCHPercTotal_O.Width = 0.53125!
        '
        'O_TotActual
        '
        Me.O_TotActual.DataField = "HoursTotal"
        Me.O_TotActual.Height = 0.15625!
        Me.O_TotActual.Left = 8.250001!
        Me.O_TotActual.Name = "O_TotActual"
        Me.O_TotActual.OutputFormat = resources.GetString("O_TotActual.OutputFormat")
        Me.O_TotActual.Style = "text-align: right"
        Me.O_TotActual.SummaryGroup = "ghOffice"
        Me.O_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.O_TotActual.Text = Nothing
        Me.O_TotActual.Top = 0.062!
        Me.O_TotActual.Width = 0.65!
        '
        'txtPercTot_O
        '
        Me.txtPercTot_O.Height = 0.15625!
        Me.txtPercTot_O.Left = 8.900001!
        Me.txtPercTot_O.Name = "txtPercTot_O"
        Me.txtPercTot_O.OutputFormat = resources.GetString("txtPercTot_O.OutputFormat")
        Me.txtPercTot_O.Style = "text-align: right"
        Me.txtPercTot_O.Text = Nothing
        Me.txtPercTot_O.Top = 0.062!
        Me.txtPercTot_O.Width = 0.53125!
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
        'TextBox74
        '
        Me.TextBox74.DataField = "CHVariance"
        Me.TextBox74.Height = 0.15625!
        Me.TextBox74.Left = 4.5875!
        Me.TextBox74.Name = "TextBox74"
        Me.TextBox74.OutputFormat = resources.GetString("TextBox74.OutputFormat")
        Me.TextBox74.Style = "text-align: right"
        Me.TextBox74.SummaryGroup = "ghOffice"
        Me.TextBox74.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox74.Text = Nothing
        Me.TextBox74.Top = 0.0625!
        Me.TextBox74.Width = 0.65!
        '
        'TextBox77
        '
        Me.TextBox77.DataField = "=""Subtotal for: "" + OfficeName"
        Me.TextBox77.Height = 0.15625!
        Me.TextBox77.Left = 0.0!
        Me.TextBox77.Name = "TextBox77"
        Me.TextBox77.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox77.Text = Nothing
        Me.TextBox77.Top = 0.0625!
        Me.TextBox77.Width = 2.225!
        '
        'txtPlanPerc_O
        '
        Me.txtPlanPerc_O.DataField = ""
        Me.txtPlanPerc_O.DistinctField = ""
        Me.txtPlanPerc_O.Height = 0.15625!
        Me.txtPlanPerc_O.Left = 9.431001!
        Me.txtPlanPerc_O.Name = "txtPlanPerc_O"
        Me.txtPlanPerc_O.OutputFormat = resources.GetString("txtPlanPerc_O.OutputFormat")
        Me.txtPlanPerc_O.Style = "text-align: right"
        Me.txtPlanPerc_O.SummaryGroup = ""
        Me.txtPlanPerc_O.Text = Nothing
        Me.txtPlanPerc_O.Top = 0.062!
        Me.txtPlanPerc_O.Width = 0.53125!
        '
        'ghDepartment
        '
        Me.ghDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.ghDepartment.DataField = "DepartmentKey"
        Me.ghDepartment.Height = 0.1875!
        Me.ghDepartment.Name = "ghDepartment"
        Me.ghDepartment.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "DepartmentName"
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 2.225!
        '
        'gfDepartment
        '
        Me.gfDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.D_CHPlan, Me.D_CHActual, Me.txtCHPercOfPlan_D, Me.txtCHPercTotal_D, Me.D_NCPlan, Me.D_NCActual, Me.txtNCHPercPlan_D, Me.txtNCHPercTotal_D, Me.D_TotPlan, Me.D_TotActual, Me.txtPercTot_D, Me.Line1, Me.TextBox73, Me.TextBox76, Me.txtPlanPerc_D})
        Me.gfDepartment.Name = "gfDepartment"
        '
        'D_CHPlan
        '
        Me.D_CHPlan.DataField = "HoursPlanBillable"
        Me.D_CHPlan.Height = 0.15625!
        Me.D_CHPlan.Left = 2.225!
        Me.D_CHPlan.Name = "D_CHPlan"
        Me.D_CHPlan.OutputFormat = resources.GetString("D_CHPlan.OutputFormat")
        Me.D_CHPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.D_CHPlan.SummaryGroup = "ghDepartment"
        Me.D_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_CHPlan.Text = Nothing
        Me.D_CHPlan.Top = 0.062!
        Me.D_CHPlan.Width = 0.65!
        '
        'D_CHActual
        '
        Me.D_CHActual.DataField = "HoursBillable"
        Me.D_CHActual.Height = 0.15625!
        Me.D_CHActual.Left = 2.875!
        Me.D_CHActual.Name = "D_CHActual"
        Me.D_CHActual.OutputFormat = resources.GetString("D_CHActual.OutputFormat")
        Me.D_CHActual.Style = "text-align: right"
        Me.D_CHActual.SummaryGroup = "ghDepartment"
        Me.D_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_CHActual.Text = Nothing
        Me.D_CHActual.Top = 0.062!
        Me.D_CHActual.Width = 0.65!
        '
        'txtCHPercOfPlan_D
        '
        Me.txtCHPercOfPlan_D.Height = 0.15625!
        Me.txtCHPercOfPlan_D.Left = 3.525!
        Me.txtCHPercOfPlan_D.Name = "txtCHPercOfPlan_D"
        Me.txtCHPercOfPlan_D.OutputFormat = resources.GetString("txtCHPercOfPlan_D.OutputFormat")
        Me.txtCHPercOfPlan_D.Style = "text-align: right"
        Me.txtCHPercOfPlan_D.Text = Nothing
        Me.txtCHPercOfPlan_D.Top = 0.062!
        Me.txtCHPercOfPlan_D.Width = 0.5!
        '
        'txtCHPercTotal_D
        '
        Me.txtCHPercTotal_D.Height = 0.15625!
        Me.txtCHPercTotal_D.Left = 4.025!
        Me.txtCHPercTotal_D.Name = "txtCHPercTotal_D"
        Me.txtCHPercTotal_D.OutputFormat = resources.GetString("txtCHPercTotal_D.OutputFormat")
        Me.txtCHPercTotal_D.Style = "text-align: right"
        Me.txtCHPercTotal_D.Text = Nothing
        Me.txtCHPercTotal_D.Top = 0.062!
        Me.txtCHPercTotal_D.Width = 0.5625!
        '
        'D_NCPlan
        '
        Me.D_NCPlan.Height = 0.15625!
        Me.D_NCPlan.Left = 5.237!
        Me.D_NCPlan.Name = "D_NCPlan"
        Me.D_NCPlan.OutputFormat = resources.GetString("D_NCPlan.OutputFormat")
        Me.D_NCPlan.Style = "text-align: right"
        Me.D_NCPlan.Text = Nothing
        Me.D_NCPlan.Top = 0.062!
        Me.D_NCPlan.Width = 0.65!
        '
        'D_NCActual
        '
        Me.D_NCActual.Height = 0.15625!
        Me.D_NCActual.Left = 5.887!
        Me.D_NCActual.Name = "D_NCActual"
        Me.D_NCActual.OutputFormat = resources.GetString("D_NCActual.OutputFormat")
        Me.D_NCActual.Style = "text-align: right"
        Me.D_NCActual.Text = Nothing
        Me.D_NCActual.Top = 0.062!
        Me.D_NCActual.Width = 0.65!
        '
        'txtNCHPercPlan_D
        '
        Me.txtNCHPercPlan_D.Height = 0.15625!
        Me.txtNCHPercPlan_D.Left = 6.538!
        Me.txtNCHPercPlan_D.Name = "txtNCHPercPlan_D"
        Me.txtNCHPercPlan_D.OutputFormat = resources.GetString("txtNCHPercPlan_D.OutputFormat")
        Me.txtNCHPercPlan_D.Style = "text-align: right"
        Me.txtNCHPercPlan_D.Text = Nothing
        Me.txtNCHPercPlan_D.Top = 0.062!
        Me.txtNCHPercPlan_D.Width = 0.53125!
        '
        'txtNCHPercTotal_D
        '
        Me.txtNCHPercTotal_D.Height = 0.15625!
        Me.txtNCHPercTotal_D.Left = 7.069!
        Me.txtNCHPercTotal_D.Name = "txtNCHPercTotal_D"
        Me.txtNCHPercTotal_D.OutputFormat = resources.GetString("txtNCHPercTotal_D.OutputFormat")
        Me.txtNCHPercTotal_D.Style = "text-align: right"
        Me.txtNCHPercTotal_D.Text = Nothing
        Me.txtNCHPercTotal_D.Top = 0.062!
        Me.txtNCHPercTotal_D.Width = 0.53125!
        '
        'D_TotPlan
        '
        Me.D_TotPlan.DataField = "HoursPlanAvailable"
        Me.D_TotPlan.Height = 0.15625!
        Me.D_TotPlan.Left = 7.6!
        Me.D_TotPlan.Name = "D_TotPlan"
        Me.D_TotPlan.OutputFormat = resources.GetString("D_TotPlan.OutputFormat")
        Me.D_TotPlan.Style = "text-align: right"
        Me.D_TotPlan.SummaryGroup = "ghDepartment"
        Me.D_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotPlan.Text = Nothing
        Me.D_TotPlan.Top = 0.062!
        Me.D_TotPlan.Width = 0.65!
        '
        'D_TotActual
        '
        Me.D_TotActual.DataField = "HoursTotal"
        Me.D_TotActual.Height = 0.15625!
        Me.D_TotActual.Left = 8.250001!
        Me.D_TotActual.Name = "D_TotActual"
        Me.D_TotActual.OutputFormat = resources.GetString("D_TotActual.OutputFormat")
        Me.D_TotActual.Style = "text-align: right"
        Me.D_TotActual.SummaryGroup = "ghDepartment"
        Me.D_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotActual.Text = Nothing
        Me.D_TotActual.Top = 0.062!
        Me.D_TotActual.Width = 0.65!
        '
        'txtPercTot_D
        '
        Me.txtPercTot_D.Height = 0.15625!
        Me.txtPercTot_D.Left = 8.900001!
        Me.txtPercTot_D.Name = "txtPercTot_D"
        Me.txtPercTot_D.OutputFormat = resources.GetString("txtPercTot_D.OutputFormat")
        Me.txtPercTot_D.Style = "text-align: right"
        Me.txtPercTot_D.Text = Nothing
        Me.txtPercTot_D.Top = 0.062!
        Me.txtPercTot_D.Width = 0.53125!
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
        'TextBox73
        '
        Me.TextBox73.DataField = "CHVariance"
        Me.TextBox73.Height = 0.15625!
        Me.TextBox73.Left = 4.5875!
        Me.TextBox73.Name = "TextBox73"
        Me.TextBox73.OutputFormat = resources.GetString("TextBox73.OutputFormat")
        Me.TextBox73.Style = "text-align: right"
        Me.TextBox73.SummaryGroup = "ghDepartment"
        Me.TextBox73.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox73.Text = Nothing
        Me.TextBox73.Top = 0.062!
        Me.TextBox73.Width = 0.65!
        '
        'TextBox76
        '
        Me.TextBox76.DataField = "=""Subtotal for: "" + DepartmentName"
        Me.TextBox76.Height = 0.15625!
        Me.TextBox76.Left = 0.0!
        Me.TextBox76.Name = "TextBox76"
        Me.TextBox76.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox76.Text = Nothing
        Me.TextBox76.Top = 0.062!
        Me.TextBox76.Width = 2.225!
        '
        'txtPlanPerc_D
        '
        Me.txtPlanPerc_D.DataField = ""
        Me.txtPlanPerc_D.DistinctField = ""
        Me.txtPlanPerc_D.Height = 0.15625!
        Me.txtPlanPerc_D.Left = 9.431001!
        Me.txtPlanPerc_D.Name = "txtPlanPerc_D"
        Me.txtPlanPerc_D.OutputFormat = resources.GetString("txtPlanPerc_D.OutputFormat")
        Me.txtPlanPerc_D.Style = "text-align: right"
        Me.txtPlanPerc_D.SummaryGroup = ""
        Me.txtPlanPerc_D.Text = Nothing
        Me.txtPlanPerc_D.Top = 0.062!
        Me.txtPlanPerc_D.Width = 0.53125!
        '
        'rptChargeabilitySummary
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
        Me.Sections.Add(Me.ghOffice)
        Me.Sections.Add(Me.ghDepartment)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.gfDepartment)
        Me.Sections.Add(Me.gfOffice)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox74, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox73, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
