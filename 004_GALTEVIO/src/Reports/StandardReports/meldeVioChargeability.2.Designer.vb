Namespace Reports.StandardReports
Partial Class meldeVioChargeability
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(meldeVioChargeability))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtHoursBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanChargeable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanNonChargeable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox72 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtHoursBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanChargeable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanNonChargeable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtHoursTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox65 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox66 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox67 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox68 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox69 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox70 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.GT_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_NCHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox75 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_CHActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_CHPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox82 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_NCHActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_NCPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_TotActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GT_TotPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox90 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox91 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox92 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox93 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox94 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox95 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc_GT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc_GT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCurMonth = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonBillableCustomerID3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPrevMonth = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox46 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox47 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox48 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox49 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox50 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID1_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID2_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID3_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID4_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNonbillableCustomerID5_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox59 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.ghOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.gfOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.O_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.O_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.O_NCHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.O_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.O_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.O_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.TextBox74 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox77 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc_O = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ghDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.gfDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.D_CHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_CHPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_NCHActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_NCPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_TotActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_TotPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.TextBox73 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox76 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_CHActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_CHPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercOfPlan_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCHPercTotal_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox100 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_NCHActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_NCPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercPlan_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNCHPercTotal_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_TotActual2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.D_TotPlan2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTot_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox108 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox109 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox110 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox111 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox112 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox113 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc_D = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPercTotAlloc_D2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanChargeable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanNonChargeable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox72, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanChargeable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanNonChargeable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox65, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox66, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox67, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox68, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox69, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox70, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox75, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_CHPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox82, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCHActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_NCPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TotPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox90, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox91, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox92, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox93, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox94, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox95, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc_GT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc_GT2, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.txtCurMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonBillableCustomerID3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPrevMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox50, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID2_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID3_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID4_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonbillableCustomerID5_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox59, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_NCHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.O_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox74, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc_O, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCHActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox73, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_CHPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercOfPlan_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCHPercTotal_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox100, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCHActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_NCPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercPlan_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNCHPercTotal_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotActual2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TotPlan2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTot_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox108, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox109, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox110, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox111, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox112, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox113, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc_D, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercTotAlloc_D2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHoursBillable, Me.txtName, Me.txtPlanChargeable, Me.txtCHPercOfPlan, Me.txtCHPercTotal, Me.txtNCHActual, Me.txtPlanNonChargeable, Me.txtNCHPercPlan, Me.txtNCHPercTotal, Me.txtHoursTotal, Me.txtPlanTotal, Me.txtPercTot, Me.TextBox72, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox19, Me.txtHoursBillable2, Me.txtPlanChargeable2, Me.txtCHPercOfPlan2, Me.txtCHPercTotal2, Me.TextBox56, Me.txtNCHActual2, Me.txtPlanNonChargeable2, Me.txtNCHPercPlan2, Me.txtNCHPercTotal2, Me.txtHoursTotal2, Me.txtPlanTotal2, Me.txtPercTot2, Me.TextBox65, Me.TextBox66, Me.TextBox67, Me.TextBox68, Me.TextBox69, Me.TextBox70, Me.txtPercTotAlloc, Me.txtPercTotAlloc2})
        Me.Detail.Height = 0.1833333!
        Me.Detail.Name = "Detail"
        '
        'txtHoursBillable
        '
        Me.txtHoursBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursBillable.DataField = "CurHoursBillable"
        Me.txtHoursBillable.Height = 0.15625!
        Me.txtHoursBillable.Left = 1.51!
        Me.txtHoursBillable.Name = "txtHoursBillable"
        Me.txtHoursBillable.OutputFormat = resources.GetString("txtHoursBillable.OutputFormat")
        Me.txtHoursBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtHoursBillable.Tag = "detail"
        Me.txtHoursBillable.Text = Nothing
        Me.txtHoursBillable.Top = 0.0!
        Me.txtHoursBillable.Width = 0.43!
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
        Me.txtName.Width = 1.51!
        '
        'txtPlanChargeable
        '
        Me.txtPlanChargeable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanChargeable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanChargeable.DataField = "CurHoursPlanBillable"
        Me.txtPlanChargeable.Height = 0.15625!
        Me.txtPlanChargeable.Left = 1.951!
        Me.txtPlanChargeable.Name = "txtPlanChargeable"
        Me.txtPlanChargeable.OutputFormat = resources.GetString("txtPlanChargeable.OutputFormat")
        Me.txtPlanChargeable.Style = "text-align: right"
        Me.txtPlanChargeable.Tag = "detail"
        Me.txtPlanChargeable.Text = Nothing
        Me.txtPlanChargeable.Top = 0.0!
        Me.txtPlanChargeable.Width = 0.43!
        '
        'txtCHPercOfPlan
        '
        Me.txtCHPercOfPlan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtCHPercOfPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercOfPlan.Height = 0.15625!
        Me.txtCHPercOfPlan.Left = 2.381!
        Me.txtCHPercOfPlan.Name = "txtCHPercOfPlan"
        Me.txtCHPercOfPlan.OutputFormat = resources.GetString("txtCHPercOfPlan.OutputFormat")
        Me.txtCHPercOfPlan.Style = "text-align: right"
        Me.txtCHPercOfPlan.Tag = "detail"
        Me.txtCHPercOfPlan.Text = Nothing
        Me.txtCHPercOfPlan.Top = 0.0!
        Me.txtCHPercOfPlan.Width = 0.43!
        '
        'txtCHPercTotal
        '
        Me.txtCHPercTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtCHPercTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercTotal.Height = 0.15625!
        Me.txtCHPercTotal.Left = 2.811!
        Me.txtCHPercTotal.Name = "txtCHPercTotal"
        Me.txtCHPercTotal.OutputFormat = resources.GetString("txtCHPercTotal.OutputFormat")
        Me.txtCHPercTotal.Style = "text-align: right"
        Me.txtCHPercTotal.Tag = "detail"
        Me.txtCHPercTotal.Text = Nothing
        Me.txtCHPercTotal.Top = 0.0!
        Me.txtCHPercTotal.Width = 0.43!
        '
        'txtNCHActual
        '
        Me.txtNCHActual.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCHActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHActual.Height = 0.15625!
        Me.txtNCHActual.Left = 3.671!
        Me.txtNCHActual.Name = "txtNCHActual"
        Me.txtNCHActual.OutputFormat = resources.GetString("txtNCHActual.OutputFormat")
        Me.txtNCHActual.Style = "text-align: right"
        Me.txtNCHActual.Tag = "detail"
        Me.txtNCHActual.Text = Nothing
        Me.txtNCHActual.Top = 0.0!
        Me.txtNCHActual.Width = 0.43!
        '
        'txtPlanNonChargeable
        '
        Me.txtPlanNonChargeable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanNonChargeable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanNonChargeable.Height = 0.15625!
        Me.txtPlanNonChargeable.Left = 4.101!
        Me.txtPlanNonChargeable.Name = "txtPlanNonChargeable"
        Me.txtPlanNonChargeable.OutputFormat = resources.GetString("txtPlanNonChargeable.OutputFormat")
        Me.txtPlanNonChargeable.Style = "text-align: right"
        Me.txtPlanNonChargeable.Tag = "detail"
        Me.txtPlanNonChargeable.Text = Nothing
        Me.txtPlanNonChargeable.Top = 0.0!
        Me.txtPlanNonChargeable.Width = 0.43!
        '
        'txtNCHPercPlan
        '
        Me.txtNCHPercPlan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCHPercPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercPlan.Height = 0.15625!
        Me.txtNCHPercPlan.Left = 4.532!
        Me.txtNCHPercPlan.Name = "txtNCHPercPlan"
        Me.txtNCHPercPlan.OutputFormat = resources.GetString("txtNCHPercPlan.OutputFormat")
        Me.txtNCHPercPlan.Style = "text-align: right"
        Me.txtNCHPercPlan.Tag = "detail"
        Me.txtNCHPercPlan.Text = Nothing
        Me.txtNCHPercPlan.Top = 0.0!
        Me.txtNCHPercPlan.Width = 0.43!
        '
        'txtNCHPercTotal
        '
        Me.txtNCHPercTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNCHPercTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNCHPercTotal.Height = 0.15625!
        Me.txtNCHPercTotal.Left = 4.962!
        Me.txtNCHPercTotal.Name = "txtNCHPercTotal"
        Me.txtNCHPercTotal.OutputFormat = resources.GetString("txtNCHPercTotal.OutputFormat")
        Me.txtNCHPercTotal.Style = "text-align: right"
        Me.txtNCHPercTotal.Tag = "detail"
        Me.txtNCHPercTotal.Text = Nothing
        Me.txtNCHPercTotal.Top = 0.0!
        Me.txtNCHPercTotal.Width = 0.43!
        '
        'txtHoursTotal
        '
        Me.txtHoursTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursTotal.DataField = "CurHoursTotal"
        Me.txtHoursTotal.Height = 0.15625!
        Me.txtHoursTotal.Left = 5.392!
        Me.txtHoursTotal.Name = "txtHoursTotal"
        Me.txtHoursTotal.OutputFormat = resources.GetString("txtHoursTotal.OutputFormat")
        Me.txtHoursTotal.Style = "text-align: right"
        Me.txtHoursTotal.Tag = "detail"
        Me.txtHoursTotal.Text = Nothing
        Me.txtHoursTotal.Top = 0.0!
        Me.txtHoursTotal.Width = 0.43!
        '
        'txtPlanTotal
        '
        Me.txtPlanTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanTotal.DataField = "CurHoursPlanAvailable"
        Me.txtPlanTotal.Height = 0.15625!
        Me.txtPlanTotal.Left = 5.822001!
        Me.txtPlanTotal.Name = "txtPlanTotal"
        Me.txtPlanTotal.OutputFormat = resources.GetString("txtPlanTotal.OutputFormat")
        Me.txtPlanTotal.Style = "text-align: right"
        Me.txtPlanTotal.Tag = "detail"
        Me.txtPlanTotal.Text = Nothing
        Me.txtPlanTotal.Top = 0.0!
        Me.txtPlanTotal.Width = 0.43!
        '
        'txtPercTot
        '
        Me.txtPercTot.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPercTot.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercTot.Height = 0.15625!
        Me.txtPercTot.Left = 6.252!
        Me.txtPercTot.Name = "txtPercTot"
        Me.txtPercTot.OutputFormat = resources.GetString("txtPercTot.OutputFormat")
        Me.txtPercTot.Style = "text-align: right"
        Me.txtPercTot.Tag = "detail"
        Me.txtPercTot.Text = Nothing
        Me.txtPercTot.Top = 0.0!
        Me.txtPercTot.Width = 0.43!
        '
        'TextBox72
        '
        Me.TextBox72.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox72.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox72.DataField = "CurCHVariance"
        Me.TextBox72.Height = 0.15625!
        Me.TextBox72.Left = 3.241!
        Me.TextBox72.Name = "TextBox72"
        Me.TextBox72.OutputFormat = resources.GetString("TextBox72.OutputFormat")
        Me.TextBox72.Style = "text-align: right"
        Me.TextBox72.Tag = "detail"
        Me.TextBox72.Text = Nothing
        Me.TextBox72.Top = 0.0!
        Me.TextBox72.Width = 0.43!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.DataField = "CurNonBillableHours1"
        Me.TextBox8.Height = 0.15625!
        Me.TextBox8.Left = 7.112!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "text-align: right"
        Me.TextBox8.Tag = "detail"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.0!
        Me.TextBox8.Width = 0.43!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.DataField = "CurNonBillableHours2"
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 7.552!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
        Me.TextBox9.Style = "text-align: right"
        Me.TextBox9.Tag = "detail"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 1.490116E-08!
        Me.TextBox9.Width = 0.43!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.DataField = "CurNonBillableHours3"
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 7.98201!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "text-align: right"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 1.490116E-08!
        Me.TextBox10.Width = 0.43!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.DataField = "CurNonBillableHours4"
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 8.412027!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "text-align: right"
        Me.TextBox11.Tag = "detail"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 1.490116E-08!
        Me.TextBox11.Width = 0.43!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.DataField = "CurNonBillableHours5"
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 8.842028!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "text-align: right"
        Me.TextBox12.Tag = "detail"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 1.490116E-08!
        Me.TextBox12.Width = 0.43!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.DataField = "CurNonBillableHoursTotal"
        Me.TextBox19.Height = 0.15625!
        Me.TextBox19.Left = 9.272028!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = resources.GetString("TextBox19.OutputFormat")
        Me.TextBox19.Style = "text-align: right"
        Me.TextBox19.Tag = "detail"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 1.490116E-08!
        Me.TextBox19.Width = 0.43!
        '
        'txtHoursBillable2
        '
        Me.txtHoursBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursBillable2.DataField = "PrevHoursBillable"
        Me.txtHoursBillable2.Height = 0.15625!
        Me.txtHoursBillable2.Left = 9.692!
        Me.txtHoursBillable2.Name = "txtHoursBillable2"
        Me.txtHoursBillable2.OutputFormat = resources.GetString("txtHoursBillable2.OutputFormat")
        Me.txtHoursBillable2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtHoursBillable2.Tag = "detail"
        Me.txtHoursBillable2.Text = Nothing
        Me.txtHoursBillable2.Top = 0.0!
        Me.txtHoursBillable2.Width = 0.4540002!
        '
        'txtPlanChargeable2
        '
        Me.txtPlanChargeable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanChargeable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanChargeable2.DataField = "PrevHoursPlanBillable"
        Me.txtPlanChargeable2.Height = 0.15625!
        Me.txtPlanChargeable2.Left = 10.149!
        Me.txtPlanChargeable2.Name = "txtPlanChargeable2"
        Me.txtPlanChargeable2.OutputFormat = resources.GetString("txtPlanChargeable2.OutputFormat")
        Me.txtPlanChargeable2.Style = "text-align: right"
        Me.txtPlanChargeable2.Tag = "detail"
        Me.txtPlanChargeable2.Text = Nothing
        Me.txtPlanChargeable2.Top = 0.0!
        Me.txtPlanChargeable2.Width = 0.4540002!
        '
        'txtCHPercOfPlan2
        '
        Me.txtCHPercOfPlan2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtCHPercOfPlan2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCHPercOfPlan2.Height = 0.15625!
        Me.txtCHPercOfPlan2.Left = 10.603!
        Me.txtCHPercOfPlan2.Name = "txtCHPercOfPlan2"
        Me.txtCHPercOfPlan2.OutputFormat = resources.GetString("txtCHPercOfPlan2.OutputFormat")
        Me.txtCHPercOfPlan2.Style = "text-align: right"
        Me.txtCHPercOfPlan2.Tag = "detail"
        Me.txtCHPercOfPlan2.Text = Nothing
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub
End Class
End Namespace
