Namespace Reports.StandardReports
Partial Public Class rptVELTELORChargeabilitySummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptVELTELORChargeabilitySummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTargetBillablePercent = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillablePercentOfHoursWorked = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursNonBillableClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursNonBillableMarketingPR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursNonBillableInternal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursNonBillableTimeOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursCharged = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilledAndUnbilledRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAverageBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTargetBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProductivityPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GT_TargetBillablePercent = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_BillablePercentOfHoursWorked = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursNonBillableClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursNonBillableMarketingPR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursNonBillableInternal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursNonBillableTimeOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_HoursCharged = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_BilledAndUnbilledRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_AverageBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_TargetBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GT_ProductivityPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ghCompany = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfCompany = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.C_TargetBillablePercent = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_BillablePercentOfHoursWorked = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox77 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursNonBillableClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursNonBillableMarketingPR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursNonBillableInternal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursNonBillableTimeOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_HoursCharged = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_BilledAndUnbilledRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_AverageBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_TargetBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.C_ProductivyPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.D_TargetBillablePercent = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_BillablePercentOfHoursWorked = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox76 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursNonBillableClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursNonBillableMarketingPR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursNonBillableInternal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursNonBillableTimeOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_HoursCharged = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_BilledAndUnbilledRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_AverageBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_TargetBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.D_ProductivityPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghManager = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfManager = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.M_TargetBillablePercent = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_BillablePercentOfHoursWorked = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursNonBillableClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursNonBillableMarketingPR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursNonBillableInternal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursNonBillableTimeOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_HoursCharged = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_BilledAndUnbilledRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_AverageBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_TargetBillRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.M_ProductivityPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtTargetBillablePercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursNonBillableClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursNonBillableInternal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursCharged, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAverageBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTargetBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProductivityPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TargetBillablePercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_HoursCharged, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_AverageBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_TargetBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GT_ProductivityPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_TargetBillablePercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_HoursCharged, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_AverageBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_TargetBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C_ProductivyPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TargetBillablePercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_HoursCharged, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_AverageBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_TargetBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.D_ProductivityPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_TargetBillablePercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_HoursCharged, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_AverageBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_TargetBillRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.M_ProductivityPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTargetBillablePercent, Me.txtName, Me.txtBillablePercentOfHoursWorked, Me.txtBillableHours, Me.txtHoursNonBillableClient, Me.txtHoursNonBillableMarketingPR, Me.txtHoursNonBillableInternal, Me.txtHoursTotal, Me.txtHoursNonBillableTimeOff, Me.txtHoursCharged, Me.txtBilledAndUnbilledRevenue, Me.txtAverageBillRate, Me.txtTargetBillRate, Me.TextBox8, Me.txtProductivityPct})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'txtTargetBillablePercent
        '
        Me.txtTargetBillablePercent.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtTargetBillablePercent.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTargetBillablePercent.DataField = "TargetBillablePercent"
        Me.txtTargetBillablePercent.Height = 0.156!
        Me.txtTargetBillablePercent.Left = 2.625!
        Me.txtTargetBillablePercent.Name = "txtTargetBillablePercent"
        Me.txtTargetBillablePercent.OutputFormat = "0.0%"
        Me.txtTargetBillablePercent.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtTargetBillablePercent.Tag = "detail"
        Me.txtTargetBillablePercent.Text = Nothing
        Me.txtTargetBillablePercent.Top = 0.0!
        Me.txtTargetBillablePercent.Width = 0.75!
        '
        'txtName
        '
        Me.txtName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtName.DataField = "UserName"
        Me.txtName.Height = 0.156!
        Me.txtName.Left = 0.5!
        Me.txtName.Name = "txtName"
        Me.txtName.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtName.Tag = "detail"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0.0!
        Me.txtName.Width = 2.094!
        '
        'txtBillablePercentOfHoursWorked
        '
        Me.txtBillablePercentOfHoursWorked.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtBillablePercentOfHoursWorked.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillablePercentOfHoursWorked.DataField = "BillablePercentOfHoursWorked"
        Me.txtBillablePercentOfHoursWorked.Height = 0.156!
        Me.txtBillablePercentOfHoursWorked.Left = 3.375!
        Me.txtBillablePercentOfHoursWorked.Name = "txtBillablePercentOfHoursWorked"
        Me.txtBillablePercentOfHoursWorked.OutputFormat = "0.0%"
        Me.txtBillablePercentOfHoursWorked.Style = "text-align: right"
        Me.txtBillablePercentOfHoursWorked.Tag = "detail"
        Me.txtBillablePercentOfHoursWorked.Text = Nothing
        Me.txtBillablePercentOfHoursWorked.Top = 0.0!
        Me.txtBillablePercentOfHoursWorked.Width = 0.75!
        '
        'txtBillableHours
        '
        Me.txtBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillableHours.DataField = "BillableHours"
        Me.txtBillableHours.Height = 0.156!
        Me.txtBillableHours.Left = 4.9!
        Me.txtBillableHours.Name = "txtBillableHours"
        Me.txtBillableHours.OutputFormat = "#,##0.00"
        Me.txtBillableHours.Style = "text-align: right"
        Me.txtBillableHours.Tag = "detail"
        Me.txtBillableHours.Text = Nothing
        Me.txtBillableHours.Top = 3.72529E-09!
        Me.txtBillableHours.Width = 0.75!
        '
        'txtHoursNonBillableClient
        '
        Me.txtHoursNonBillableClient.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursNonBillableClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursNonBillableClient.DataField = "HoursNonBillableClient"
        Me.txtHoursNonBillableClient.Height = 0.156!
        Me.txtHoursNonBillableClient.Left = 5.65!
        Me.txtHoursNonBillableClient.Name = "txtHoursNonBillableClient"
        Me.txtHoursNonBillableClient.OutputFormat = "#,##0.00"
        Me.txtHoursNonBillableClient.Style = "text-align: right"
        Me.txtHoursNonBillableClient.Tag = "detail"
        Me.txtHoursNonBillableClient.Text = Nothing
        Me.txtHoursNonBillableClient.Top = 3.72529E-09!
        Me.txtHoursNonBillableClient.Width = 0.75!
        '
        'txtHoursNonBillableMarketingPR
        '
        Me.txtHoursNonBillableMarketingPR.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursNonBillableMarketingPR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursNonBillableMarketingPR.DataField = "HoursNonBillableMarketingPR"
        Me.txtHoursNonBillableMarketingPR.Height = 0.156!
        Me.txtHoursNonBillableMarketingPR.Left = 6.4!
        Me.txtHoursNonBillableMarketingPR.Name = "txtHoursNonBillableMarketingPR"
        Me.txtHoursNonBillableMarketingPR.OutputFormat = "#,##0.00"
        Me.txtHoursNonBillableMarketingPR.Style = "text-align: right"
        Me.txtHoursNonBillableMarketingPR.Tag = "detail"
        Me.txtHoursNonBillableMarketingPR.Text = Nothing
        Me.txtHoursNonBillableMarketingPR.Top = 3.72529E-09!
        Me.txtHoursNonBillableMarketingPR.Width = 0.75!
        '
        'txtHoursNonBillableInternal
        '
        Me.txtHoursNonBillableInternal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursNonBillableInternal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursNonBillableInternal.DataField = "HoursNonBillableInternal"
        Me.txtHoursNonBillableInternal.Height = 0.156!
        Me.txtHoursNonBillableInternal.Left = 7.15!
        Me.txtHoursNonBillableInternal.Name = "txtHoursNonBillableInternal"
        Me.txtHoursNonBillableInternal.OutputFormat = "#,##0.00"
        Me.txtHoursNonBillableInternal.Style = "text-align: right"
        Me.txtHoursNonBillableInternal.Tag = "detail"
        Me.txtHoursNonBillableInternal.Text = Nothing
        Me.txtHoursNonBillableInternal.Top = 3.72529E-09!
        Me.txtHoursNonBillableInternal.Width = 0.75!
        '
        'txtHoursTotal
        '
        Me.txtHoursTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursTotal.DataField = "HoursTotal"
        Me.txtHoursTotal.Height = 0.156!
        Me.txtHoursTotal.Left = 7.9!
        Me.txtHoursTotal.Name = "txtHoursTotal"
        Me.txtHoursTotal.OutputFormat = "#,##0.00"
        Me.txtHoursTotal.Style = "text-align: right"
        Me.txtHoursTotal.Tag = "detail"
        Me.txtHoursTotal.Text = Nothing
        Me.txtHoursTotal.Top = 3.72529E-09!
        Me.txtHoursTotal.Width = 0.75!
        '
        'txtHoursNonBillableTimeOff
        '
        Me.txtHoursNonBillableTimeOff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursNonBillableTimeOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursNonBillableTimeOff.DataField = "HoursNonBillableTimeOff"
        Me.txtHoursNonBillableTimeOff.Height = 0.156!
        Me.txtHoursNonBillableTimeOff.Left = 8.650001!
        Me.txtHoursNonBillableTimeOff.Name = "txtHoursNonBillableTimeOff"
        Me.txtHoursNonBillableTimeOff.OutputFormat = "#,##0.00"
        Me.txtHoursNonBillableTimeOff.Style = "text-align: right"
        Me.txtHoursNonBillableTimeOff.Tag = "detail"
        Me.txtHoursNonBillableTimeOff.Text = Nothing
        Me.txtHoursNonBillableTimeOff.Top = 3.72529E-09!
        Me.txtHoursNonBillableTimeOff.Width = 0.75!
        '
        'txtHoursCharged
        '
        Me.txtHoursCharged.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtHoursCharged.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursCharged.DataField = "HoursCharged"
        Me.txtHoursCharged.Height = 0.156!
        Me.txtHoursCharged.Left = 9.400001!
        Me.txtHoursCharged.Name = "txtHoursCharged"
        Me.txtHoursCharged.OutputFormat = "#,##0.00"
        Me.txtHoursCharged.Style = "text-align: right"
        Me.txtHoursCharged.Tag = "detail"
        Me.txtHoursCharged.Text = Nothing
        Me.txtHoursCharged.Top = 3.72529E-09!
        Me.txtHoursCharged.Width = 0.75!
        '
        'txtBilledAndUnbilledRevenue
        '
        Me.txtBilledAndUnbilledRevenue.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtBilledAndUnbilledRevenue.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledAndUnbilledRevenue.DataField = "BilledAndUnbilledRevenue"
        Me.txtBilledAndUnbilledRevenue.Height = 0.156!
        Me.txtBilledAndUnbilledRevenue.Left = 10.15!
        Me.txtBilledAndUnbilledRevenue.Name = "txtBilledAndUnbilledRevenue"
        Me.txtBilledAndUnbilledRevenue.OutputFormat = "#,##0.00"
        Me.txtBilledAndUnbilledRevenue.Style = "text-align: right"
        Me.txtBilledAndUnbilledRevenue.Tag = "detail"
        Me.txtBilledAndUnbilledRevenue.Text = Nothing
        Me.txtBilledAndUnbilledRevenue.Top = 3.72529E-09!
        Me.txtBilledAndUnbilledRevenue.Width = 1.0!
        '
        'txtAverageBillRate
        '
        Me.txtAverageBillRate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAverageBillRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAverageBillRate.DataField = "AverageBillRate"
        Me.txtAverageBillRate.Height = 0.156!
        Me.txtAverageBillRate.Left = 11.9!
        Me.txtAverageBillRate.Name = "txtAverageBillRate"
        Me.txtAverageBillRate.OutputFormat = "#,##0.00"
        Me.txtAverageBillRate.Style = "text-align: right"
        Me.txtAverageBillRate.Tag = "detail"
        Me.txtAverageBillRate.Text = Nothing
        Me.txtAverageBillRate.Top = 3.72529E-09!
        Me.txtAverageBillRate.Width = 0.75!
        '
        'txtTargetBillRate
        '
        Me.txtTargetBillRate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtTargetBillRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTargetBillRate.DataField = "TargetBillRate"
        Me.txtTargetBillRate.Height = 0.156!
        Me.txtTargetBillRate.Left = 11.15!
        Me.txtTargetBillRate.Name = "txtTargetBillRate"
        Me.txtTargetBillRate.OutputFormat = "#,##0.00"
        Me.txtTargetBillRate.Style = "text-align: right"
        Me.txtTargetBillRate.Tag = "detail"
        Me.txtTargetBillRate.Text = Nothing
        Me.txtTargetBillRate.Top = 3.72529E-09!
        Me.txtTargetBillRate.Width = 0.75!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.DataField = "DollarsWriteOff"
        Me.TextBox8.Height = 0.156!
        Me.TextBox8.Left = 12.65!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = "#,##0.00"
        Me.TextBox8.Style = "text-align: right"
        Me.TextBox8.Tag = "detail"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 3.72529E-09!
        Me.TextBox8.Width = 0.75!
        '
        'txtProductivityPct
        '
        Me.txtProductivityPct.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtProductivityPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtProductivityPct.DataField = "ProductivePercentOfHoursWorked"
        Me.txtProductivityPct.DistinctField = ""
        Me.txtProductivityPct.Height = 0.156!
        Me.txtProductivityPct.Left = 4.15!
        Me.txtProductivityPct.Name = "txtProductivityPct"
        Me.txtProductivityPct.OutputFormat = "0.0%"
        Me.txtProductivityPct.Style = "text-align: right"
        Me.txtProductivityPct.SummaryGroup = ""
        Me.txtProductivityPct.Tag = "detail"
        Me.txtProductivityPct.Text = Nothing
        Me.txtProductivityPct.Top = 0.01!
        Me.txtProductivityPct.Width = 0.75!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.GT_TargetBillablePercent, Me.GT_BillablePercentOfHoursWorked, Me.GT_BillableHours, Me.GT_HoursNonBillableClient, Me.GT_HoursNonBillableMarketingPR, Me.GT_HoursNonBillableInternal, Me.GT_HoursTotal, Me.GT_HoursNonBillableTimeOff, Me.GT_HoursCharged, Me.GT_BilledAndUnbilledRevenue, Me.GT_AverageBillRate, Me.GT_TargetBillRate, Me.TextBox12, Me.GT_ProductivityPct})
        Me.ReportFooter.Height = 0.5000003!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'GT_TargetBillablePercent
        '
        Me.GT_TargetBillablePercent.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_TargetBillablePercent.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_TargetBillablePercent.DataField = "TargetBillablePercent"
        Me.GT_TargetBillablePercent.Height = 0.156!
        Me.GT_TargetBillablePercent.Left = 2.625!
        Me.GT_TargetBillablePercent.Name = "GT_TargetBillablePercent"
        Me.GT_TargetBillablePercent.OutputFormat = "0.0%"
        Me.GT_TargetBillablePercent.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.GT_TargetBillablePercent.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.GT_TargetBillablePercent.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_TargetBillablePercent.Text = Nothing
        Me.GT_TargetBillablePercent.Top = 0.062!
        Me.GT_TargetBillablePercent.Width = 0.75!
        '
        'GT_BillablePercentOfHoursWorked
        '
        Me.GT_BillablePercentOfHoursWorked.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_BillablePercentOfHoursWorked.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_BillablePercentOfHoursWorked.DataField = "BillablePercentOfHoursWorked"
        Me.GT_BillablePercentOfHoursWorked.Height = 0.156!
        Me.GT_BillablePercentOfHoursWorked.Left = 3.375!
        Me.GT_BillablePercentOfHoursWorked.Name = "GT_BillablePercentOfHoursWorked"
        Me.GT_BillablePercentOfHoursWorked.OutputFormat = "0.0%"
        Me.GT_BillablePercentOfHoursWorked.Style = "text-align: right"
        Me.GT_BillablePercentOfHoursWorked.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.GT_BillablePercentOfHoursWorked.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_BillablePercentOfHoursWorked.Text = Nothing
        Me.GT_BillablePercentOfHoursWorked.Top = 0.062!
        Me.GT_BillablePercentOfHoursWorked.Width = 0.75!
        '
        'GT_BillableHours
        '
        Me.GT_BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_BillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_BillableHours.DataField = "BillableHours"
        Me.GT_BillableHours.Height = 0.156!
        Me.GT_BillableHours.Left = 4.9!
        Me.GT_BillableHours.Name = "GT_BillableHours"
        Me.GT_BillableHours.OutputFormat = "#,##0.00"
        Me.GT_BillableHours.Style = "text-align: right"
        Me.GT_BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_BillableHours.Text = Nothing
        Me.GT_BillableHours.Top = 0.062!
        Me.GT_BillableHours.Width = 0.75!
        '
        'GT_HoursNonBillableClient
        '
        Me.GT_HoursNonBillableClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursNonBillableClient.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursNonBillableClient.DataField = "HoursNonBillableClient"
        Me.GT_HoursNonBillableClient.Height = 0.156!
        Me.GT_HoursNonBillableClient.Left = 5.65!
        Me.GT_HoursNonBillableClient.Name = "GT_HoursNonBillableClient"
        Me.GT_HoursNonBillableClient.OutputFormat = "#,##0.00"
        Me.GT_HoursNonBillableClient.Style = "text-align: right"
        Me.GT_HoursNonBillableClient.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursNonBillableClient.Text = Nothing
        Me.GT_HoursNonBillableClient.Top = 0.062!
        Me.GT_HoursNonBillableClient.Width = 0.75!
        '
        'GT_HoursNonBillableMarketingPR
        '
        Me.GT_HoursNonBillableMarketingPR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursNonBillableMarketingPR.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursNonBillableMarketingPR.DataField = "HoursNonBillableMarketingPR"
        Me.GT_HoursNonBillableMarketingPR.Height = 0.156!
        Me.GT_HoursNonBillableMarketingPR.Left = 6.4!
        Me.GT_HoursNonBillableMarketingPR.Name = "GT_HoursNonBillableMarketingPR"
        Me.GT_HoursNonBillableMarketingPR.OutputFormat = "#,##0.00"
        Me.GT_HoursNonBillableMarketingPR.Style = "text-align: right"
        Me.GT_HoursNonBillableMarketingPR.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursNonBillableMarketingPR.Text = Nothing
        Me.GT_HoursNonBillableMarketingPR.Top = 0.062!
        Me.GT_HoursNonBillableMarketingPR.Width = 0.75!
        '
        'GT_HoursNonBillableInternal
        '
        Me.GT_HoursNonBillableInternal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursNonBillableInternal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursNonBillableInternal.DataField = "HoursNonBillableInternal"
        Me.GT_HoursNonBillableInternal.Height = 0.156!
        Me.GT_HoursNonBillableInternal.Left = 7.15!
        Me.GT_HoursNonBillableInternal.Name = "GT_HoursNonBillableInternal"
        Me.GT_HoursNonBillableInternal.OutputFormat = "#,##0.00"
        Me.GT_HoursNonBillableInternal.Style = "text-align: right"
        Me.GT_HoursNonBillableInternal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursNonBillableInternal.Text = Nothing
        Me.GT_HoursNonBillableInternal.Top = 0.062!
        Me.GT_HoursNonBillableInternal.Width = 0.75!
        '
        'GT_HoursTotal
        '
        Me.GT_HoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursTotal.DataField = "HoursTotal"
        Me.GT_HoursTotal.Height = 0.156!
        Me.GT_HoursTotal.Left = 7.9!
        Me.GT_HoursTotal.Name = "GT_HoursTotal"
        Me.GT_HoursTotal.OutputFormat = "#,##0.00"
        Me.GT_HoursTotal.Style = "text-align: right"
        Me.GT_HoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursTotal.Text = Nothing
        Me.GT_HoursTotal.Top = 0.062!
        Me.GT_HoursTotal.Width = 0.75!
        '
        'GT_HoursNonBillableTimeOff
        '
        Me.GT_HoursNonBillableTimeOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursNonBillableTimeOff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursNonBillableTimeOff.DataField = "HoursNonBillableTimeOff"
        Me.GT_HoursNonBillableTimeOff.Height = 0.156!
        Me.GT_HoursNonBillableTimeOff.Left = 8.650001!
        Me.GT_HoursNonBillableTimeOff.Name = "GT_HoursNonBillableTimeOff"
        Me.GT_HoursNonBillableTimeOff.OutputFormat = "#,##0.00"
        Me.GT_HoursNonBillableTimeOff.Style = "text-align: right"
        Me.GT_HoursNonBillableTimeOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursNonBillableTimeOff.Text = Nothing
        Me.GT_HoursNonBillableTimeOff.Top = 0.062!
        Me.GT_HoursNonBillableTimeOff.Width = 0.75!
        '
        'GT_HoursCharged
        '
        Me.GT_HoursCharged.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_HoursCharged.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_HoursCharged.DataField = "HoursCharged"
        Me.GT_HoursCharged.Height = 0.156!
        Me.GT_HoursCharged.Left = 9.400001!
        Me.GT_HoursCharged.Name = "GT_HoursCharged"
        Me.GT_HoursCharged.OutputFormat = "#,##0.00"
        Me.GT_HoursCharged.Style = "text-align: right"
        Me.GT_HoursCharged.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_HoursCharged.Text = Nothing
        Me.GT_HoursCharged.Top = 0.062!
        Me.GT_HoursCharged.Width = 0.75!
        '
        'GT_BilledAndUnbilledRevenue
        '
        Me.GT_BilledAndUnbilledRevenue.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_BilledAndUnbilledRevenue.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_BilledAndUnbilledRevenue.DataField = "BilledAndUnbilledRevenue"
        Me.GT_BilledAndUnbilledRevenue.Height = 0.156!
        Me.GT_BilledAndUnbilledRevenue.Left = 10.15!
        Me.GT_BilledAndUnbilledRevenue.Name = "GT_BilledAndUnbilledRevenue"
        Me.GT_BilledAndUnbilledRevenue.OutputFormat = "#,##0.00"
        Me.GT_BilledAndUnbilledRevenue.Style = "text-align: right"
        Me.GT_BilledAndUnbilledRevenue.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_BilledAndUnbilledRevenue.Text = Nothing
        Me.GT_BilledAndUnbilledRevenue.Top = 0.062!
        Me.GT_BilledAndUnbilledRevenue.Width = 1.0!
        '
        'GT_AverageBillRate
        '
        Me.GT_AverageBillRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_AverageBillRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_AverageBillRate.DataField = "AverageBillRate"
        Me.GT_AverageBillRate.Height = 0.156!
        Me.GT_AverageBillRate.Left = 11.9!
        Me.GT_AverageBillRate.Name = "GT_AverageBillRate"
        Me.GT_AverageBillRate.OutputFormat = "#,##0.00"
        Me.GT_AverageBillRate.Style = "text-align: right"
        Me.GT_AverageBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.GT_AverageBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_AverageBillRate.Text = Nothing
        Me.GT_AverageBillRate.Top = 0.062!
        Me.GT_AverageBillRate.Width = 0.75!
        '
        'GT_TargetBillRate
        '
        Me.GT_TargetBillRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_TargetBillRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_TargetBillRate.DataField = "TargetBillRate"
        Me.GT_TargetBillRate.Height = 0.156!
        Me.GT_TargetBillRate.Left = 11.15!
        Me.GT_TargetBillRate.Name = "GT_TargetBillRate"
        Me.GT_TargetBillRate.OutputFormat = "#,##0.00"
        Me.GT_TargetBillRate.Style = "text-align: right"
        Me.GT_TargetBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.GT_TargetBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_TargetBillRate.Text = Nothing
        Me.GT_TargetBillRate.Top = 0.062!
        Me.GT_TargetBillRate.Width = 0.75!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.DataField = "DollarsWriteOff"
        Me.TextBox12.Height = 0.156!
        Me.TextBox12.Left = 12.65!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = "#,##0.00"
        Me.TextBox12.Style = "text-align: right"
        Me.TextBox12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0.062!
        Me.TextBox12.Width = 0.75!
        '
        'GT_ProductivityPct
        '
        Me.GT_ProductivityPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.GT_ProductivityPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.GT_ProductivityPct.DataField = "ProductivePercentOfHoursWorked"
        Me.GT_ProductivityPct.DistinctField = ""
        Me.GT_ProductivityPct.Height = 0.156!
        Me.GT_ProductivityPct.Left = 4.125!
        Me.GT_ProductivityPct.Name = "GT_ProductivityPct"
        Me.GT_ProductivityPct.OutputFormat = "0.0%"
        Me.GT_ProductivityPct.Style = "text-align: right"
        Me.GT_ProductivityPct.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.GT_ProductivityPct.SummaryGroup = ""
        Me.GT_ProductivityPct.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.GT_ProductivityPct.Text = Nothing
        Me.GT_ProductivityPct.Top = 0.062!
        Me.GT_ProductivityPct.Width = 0.7750001!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.TextBox3, Me.TextBox4, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox18, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox71, Me.TextBox7, Me.TextBox17})
        Me.PageHeader.Height = 0.6770833!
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
        Me.Field2.Height = 0.583!
        Me.Field2.Left = 2.625!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Target Billable %"
        Me.Field2.Top = 0.04!
        Me.Field2.Width = 0.75!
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
        Me.Field7.Height = 0.5830001!
        Me.Field7.Left = 0.0!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Person"
        Me.Field7.Top = 0.04!
        Me.Field7.Width = 2.609375!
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
        Me.TextBox3.Height = 0.583!
        Me.TextBox3.Left = 3.375!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Actual Billable % of Hours Worked"
        Me.TextBox3.Top = 0.04!
        Me.TextBox3.Width = 0.75!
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
        Me.TextBox4.Height = 0.583!
        Me.TextBox4.Left = 4.9!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Billable Hours"
        Me.TextBox4.Top = 0.04!
        Me.TextBox4.Width = 0.75!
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
        Me.TextBox13.Height = 0.583!
        Me.TextBox13.Left = 5.65!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "Client Non-billable Hours"
        Me.TextBox13.Top = 0.04!
        Me.TextBox13.Width = 0.75!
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
        Me.TextBox14.Height = 0.583!
        Me.TextBox14.Left = 7.15!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "heading"
        Me.TextBox14.Text = "Internal Project Hours"
        Me.TextBox14.Top = 0.04!
        Me.TextBox14.Width = 0.75!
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
        Me.TextBox15.Height = 0.583!
        Me.TextBox15.Left = 7.9!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox15.Tag = "heading"
        Me.TextBox15.Text = "Total Hours Worked"
        Me.TextBox15.Top = 0.04!
        Me.TextBox15.Width = 0.75!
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
        Me.TextBox16.Height = 0.583!
        Me.TextBox16.Left = 8.650001!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox16.Tag = "heading"
        Me.TextBox16.Text = "Time off Hours"
        Me.TextBox16.Top = 0.04!
        Me.TextBox16.Width = 0.75!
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
        Me.TextBox18.Height = 0.583!
        Me.TextBox18.Left = 9.400001!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox18.Tag = "heading"
        Me.TextBox18.Text = "Total Hours Charged"
        Me.TextBox18.Top = 0.04!
        Me.TextBox18.Width = 0.75!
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
        Me.TextBox26.Height = 0.583!
        Me.TextBox26.Left = 10.15!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox26.Tag = "heading"
        Me.TextBox26.Text = "Billed & Unbilled Revenue"
        Me.TextBox26.Top = 0.04!
        Me.TextBox26.Width = 1.0!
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
        Me.TextBox27.Height = 0.583!
        Me.TextBox27.Left = 11.15!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox27.Tag = "heading"
        Me.TextBox27.Text = "Target Bill Rate"
        Me.TextBox27.Top = 0.04!
        Me.TextBox27.Width = 0.75!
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
        Me.TextBox28.Height = 0.583!
        Me.TextBox28.Left = 11.9!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox28.Tag = "heading"
        Me.TextBox28.Text = "Average Bill Rate"
        Me.TextBox28.Top = 0.04!
        Me.TextBox28.Width = 0.75!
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
        Me.TextBox71.Height = 0.583!
        Me.TextBox71.Left = 6.4!
        Me.TextBox71.Name = "TextBox71"
        Me.TextBox71.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox71.Tag = "heading"
        Me.TextBox71.Text = "Internal - Marketing and PR Hours"
        Me.TextBox71.Top = 0.04!
        Me.TextBox71.Width = 0.75!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Height = 0.583!
        Me.TextBox7.Left = 12.65!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox7.Tag = "heading"
        Me.TextBox7.Text = "Write Off $"
        Me.TextBox7.Top = 0.04!
        Me.TextBox7.Width = 0.75!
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
        Me.TextBox17.Height = 0.583!
        Me.TextBox17.Left = 4.125!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox17.Tag = "heading"
        Me.TextBox17.Text = "Productivity %"
        Me.TextBox17.Top = 0.04!
        Me.TextBox17.Width = 0.7750001!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ghCompany
        '
        Me.ghCompany.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox2})
        Me.ghCompany.DataField = "CompanyKey"
        Me.ghCompany.Height = 0.1875!
        Me.ghCompany.Name = "ghCompany"
        Me.ghCompany.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "CompanyName"
        Me.TextBox2.Height = 0.156!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 3.0!
        '
        'gfCompany
        '
        Me.gfCompany.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.C_TargetBillablePercent, Me.C_BillablePercentOfHoursWorked, Me.Line2, Me.TextBox77, Me.C_BillableHours, Me.C_HoursNonBillableClient, Me.C_HoursNonBillableMarketingPR, Me.C_HoursNonBillableInternal, Me.C_HoursTotal, Me.C_HoursNonBillableTimeOff, Me.C_HoursCharged, Me.C_BilledAndUnbilledRevenue, Me.C_AverageBillRate, Me.C_TargetBillRate, Me.TextBox11, Me.C_ProductivyPct})
        Me.gfCompany.Name = "gfCompany"
        '
        'C_TargetBillablePercent
        '
        Me.C_TargetBillablePercent.DataField = "TargetBillablePercent"
        Me.C_TargetBillablePercent.Height = 0.156!
        Me.C_TargetBillablePercent.Left = 2.625!
        Me.C_TargetBillablePercent.Name = "C_TargetBillablePercent"
        Me.C_TargetBillablePercent.OutputFormat = "0.0%"
        Me.C_TargetBillablePercent.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.C_TargetBillablePercent.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.C_TargetBillablePercent.SummaryGroup = "ghCompany"
        Me.C_TargetBillablePercent.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_TargetBillablePercent.Text = Nothing
        Me.C_TargetBillablePercent.Top = 0.063!
        Me.C_TargetBillablePercent.Width = 0.75!
        '
        'C_BillablePercentOfHoursWorked
        '
        Me.C_BillablePercentOfHoursWorked.DataField = "BillablePercentOfHoursWorked"
        Me.C_BillablePercentOfHoursWorked.Height = 0.156!
        Me.C_BillablePercentOfHoursWorked.Left = 3.375!
        Me.C_BillablePercentOfHoursWorked.Name = "C_BillablePercentOfHoursWorked"
        Me.C_BillablePercentOfHoursWorked.OutputFormat = "0.0%"
        Me.C_BillablePercentOfHoursWorked.Style = "text-align: right"
        Me.C_BillablePercentOfHoursWorked.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.C_BillablePercentOfHoursWorked.SummaryGroup = "ghCompany"
        Me.C_BillablePercentOfHoursWorked.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_BillablePercentOfHoursWorked.Text = Nothing
        Me.C_BillablePercentOfHoursWorked.Top = 0.063!
        Me.C_BillablePercentOfHoursWorked.Width = 0.75!
        '
        'Line2
        '
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 3.375!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.02256944!
        Me.Line2.Width = 10.03!
        Me.Line2.X1 = 3.375!
        Me.Line2.X2 = 13.405!
        Me.Line2.Y1 = 0.02256944!
        Me.Line2.Y2 = 0.02256944!
        '
        'TextBox77
        '
        Me.TextBox77.DataField = "=""Subtotal for: "" + CompanyName"
        Me.TextBox77.Height = 0.156!
        Me.TextBox77.Left = 0.0!
        Me.TextBox77.Name = "TextBox77"
        Me.TextBox77.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox77.Text = Nothing
        Me.TextBox77.Top = 0.063!
        Me.TextBox77.Width = 2.5!
        '
        'C_BillableHours
        '
        Me.C_BillableHours.DataField = "BillableHours"
        Me.C_BillableHours.Height = 0.156!
        Me.C_BillableHours.Left = 4.9!
        Me.C_BillableHours.Name = "C_BillableHours"
        Me.C_BillableHours.OutputFormat = "#,##0.00"
        Me.C_BillableHours.Style = "text-align: right"
        Me.C_BillableHours.SummaryGroup = "ghCompany"
        Me.C_BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_BillableHours.Text = Nothing
        Me.C_BillableHours.Top = 0.06300001!
        Me.C_BillableHours.Width = 0.75!
        '
        'C_HoursNonBillableClient
        '
        Me.C_HoursNonBillableClient.DataField = "HoursNonBillableClient"
        Me.C_HoursNonBillableClient.Height = 0.156!
        Me.C_HoursNonBillableClient.Left = 5.65!
        Me.C_HoursNonBillableClient.Name = "C_HoursNonBillableClient"
        Me.C_HoursNonBillableClient.OutputFormat = "#,##0.00"
        Me.C_HoursNonBillableClient.Style = "text-align: right"
        Me.C_HoursNonBillableClient.SummaryGroup = "ghCompany"
        Me.C_HoursNonBillableClient.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursNonBillableClient.Text = Nothing
        Me.C_HoursNonBillableClient.Top = 0.06300001!
        Me.C_HoursNonBillableClient.Width = 0.75!
        '
        'C_HoursNonBillableMarketingPR
        '
        Me.C_HoursNonBillableMarketingPR.DataField = "HoursNonBillableMarketingPR"
        Me.C_HoursNonBillableMarketingPR.Height = 0.156!
        Me.C_HoursNonBillableMarketingPR.Left = 6.4!
        Me.C_HoursNonBillableMarketingPR.Name = "C_HoursNonBillableMarketingPR"
        Me.C_HoursNonBillableMarketingPR.OutputFormat = "#,##0.00"
        Me.C_HoursNonBillableMarketingPR.Style = "text-align: right"
        Me.C_HoursNonBillableMarketingPR.SummaryGroup = "ghCompany"
        Me.C_HoursNonBillableMarketingPR.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursNonBillableMarketingPR.Text = Nothing
        Me.C_HoursNonBillableMarketingPR.Top = 0.06300001!
        Me.C_HoursNonBillableMarketingPR.Width = 0.75!
        '
        'C_HoursNonBillableInternal
        '
        Me.C_HoursNonBillableInternal.DataField = "HoursNonBillableInternal"
        Me.C_HoursNonBillableInternal.Height = 0.156!
        Me.C_HoursNonBillableInternal.Left = 7.15!
        Me.C_HoursNonBillableInternal.Name = "C_HoursNonBillableInternal"
        Me.C_HoursNonBillableInternal.OutputFormat = "#,##0.00"
        Me.C_HoursNonBillableInternal.Style = "text-align: right"
        Me.C_HoursNonBillableInternal.SummaryGroup = "ghCompany"
        Me.C_HoursNonBillableInternal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursNonBillableInternal.Text = Nothing
        Me.C_HoursNonBillableInternal.Top = 0.06300001!
        Me.C_HoursNonBillableInternal.Width = 0.75!
        '
        'C_HoursTotal
        '
        Me.C_HoursTotal.DataField = "HoursTotal"
        Me.C_HoursTotal.Height = 0.156!
        Me.C_HoursTotal.Left = 7.9!
        Me.C_HoursTotal.Name = "C_HoursTotal"
        Me.C_HoursTotal.OutputFormat = "#,##0.00"
        Me.C_HoursTotal.Style = "text-align: right"
        Me.C_HoursTotal.SummaryGroup = "ghCompany"
        Me.C_HoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursTotal.Text = Nothing
        Me.C_HoursTotal.Top = 0.06300001!
        Me.C_HoursTotal.Width = 0.75!
        '
        'C_HoursNonBillableTimeOff
        '
        Me.C_HoursNonBillableTimeOff.DataField = "HoursNonBillableTimeOff"
        Me.C_HoursNonBillableTimeOff.Height = 0.156!
        Me.C_HoursNonBillableTimeOff.Left = 8.650001!
        Me.C_HoursNonBillableTimeOff.Name = "C_HoursNonBillableTimeOff"
        Me.C_HoursNonBillableTimeOff.OutputFormat = "#,##0.00"
        Me.C_HoursNonBillableTimeOff.Style = "text-align: right"
        Me.C_HoursNonBillableTimeOff.SummaryGroup = "ghCompany"
        Me.C_HoursNonBillableTimeOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursNonBillableTimeOff.Text = Nothing
        Me.C_HoursNonBillableTimeOff.Top = 0.06300001!
        Me.C_HoursNonBillableTimeOff.Width = 0.75!
        '
        'C_HoursCharged
        '
        Me.C_HoursCharged.DataField = "HoursCharged"
        Me.C_HoursCharged.Height = 0.156!
        Me.C_HoursCharged.Left = 9.400001!
        Me.C_HoursCharged.Name = "C_HoursCharged"
        Me.C_HoursCharged.OutputFormat = "#,##0.00"
        Me.C_HoursCharged.Style = "text-align: right"
        Me.C_HoursCharged.SummaryGroup = "ghCompany"
        Me.C_HoursCharged.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_HoursCharged.Text = Nothing
        Me.C_HoursCharged.Top = 0.06300001!
        Me.C_HoursCharged.Width = 0.75!
        '
        'C_BilledAndUnbilledRevenue
        '
        Me.C_BilledAndUnbilledRevenue.DataField = "BilledAndUnbilledRevenue"
        Me.C_BilledAndUnbilledRevenue.Height = 0.156!
        Me.C_BilledAndUnbilledRevenue.Left = 10.15!
        Me.C_BilledAndUnbilledRevenue.Name = "C_BilledAndUnbilledRevenue"
        Me.C_BilledAndUnbilledRevenue.OutputFormat = "#,##0.00"
        Me.C_BilledAndUnbilledRevenue.Style = "text-align: right"
        Me.C_BilledAndUnbilledRevenue.SummaryGroup = "ghCompany"
        Me.C_BilledAndUnbilledRevenue.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_BilledAndUnbilledRevenue.Text = Nothing
        Me.C_BilledAndUnbilledRevenue.Top = 0.06300001!
        Me.C_BilledAndUnbilledRevenue.Width = 1.0!
        '
        'C_AverageBillRate
        '
        Me.C_AverageBillRate.DataField = "AverageBillRate"
        Me.C_AverageBillRate.Height = 0.156!
        Me.C_AverageBillRate.Left = 11.9!
        Me.C_AverageBillRate.Name = "C_AverageBillRate"
        Me.C_AverageBillRate.OutputFormat = "#,##0.00"
        Me.C_AverageBillRate.Style = "text-align: right"
        Me.C_AverageBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.C_AverageBillRate.SummaryGroup = "ghCompany"
        Me.C_AverageBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_AverageBillRate.Text = Nothing
        Me.C_AverageBillRate.Top = 0.06300001!
        Me.C_AverageBillRate.Width = 0.75!
        '
        'C_TargetBillRate
        '
        Me.C_TargetBillRate.DataField = "TargetBillRate"
        Me.C_TargetBillRate.Height = 0.156!
        Me.C_TargetBillRate.Left = 11.15!
        Me.C_TargetBillRate.Name = "C_TargetBillRate"
        Me.C_TargetBillRate.OutputFormat = "#,##0.00"
        Me.C_TargetBillRate.Style = "text-align: right"
        Me.C_TargetBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.C_TargetBillRate.SummaryGroup = "ghCompany"
        Me.C_TargetBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_TargetBillRate.Text = Nothing
        Me.C_TargetBillRate.Top = 0.06300001!
        Me.C_TargetBillRate.Width = 0.75!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "DollarsWriteOff"
        Me.TextBox11.Height = 0.156!
        Me.TextBox11.Left = 12.65!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = "#,##0.00"
        Me.TextBox11.Style = "text-align: right"
        Me.TextBox11.SummaryGroup = "ghCompany"
        Me.TextBox11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0.06300001!
        Me.TextBox11.Width = 0.75!
        '
        'C_ProductivyPct
        '
        Me.C_ProductivyPct.DataField = "ProductivePercentOfHoursWorked"
        Me.C_ProductivyPct.DistinctField = ""
        Me.C_ProductivyPct.Height = 0.156!
        Me.C_ProductivyPct.Left = 4.125!
        Me.C_ProductivyPct.Name = "C_ProductivyPct"
        Me.C_ProductivyPct.OutputFormat = "0.0%"
        Me.C_ProductivyPct.Style = "text-align: right"
        Me.C_ProductivyPct.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.C_ProductivyPct.SummaryGroup = "ghCompany"
        Me.C_ProductivyPct.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.C_ProductivyPct.Text = Nothing
        Me.C_ProductivyPct.Top = 0.063!
        Me.C_ProductivyPct.Width = 0.75!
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
        Me.TextBox1.Height = 0.156!
        Me.TextBox1.Left = 0.175!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 2.825!
        '
        'gfDepartment
        '
        Me.gfDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.D_TargetBillablePercent, Me.D_BillablePercentOfHoursWorked, Me.Line1, Me.TextBox76, Me.D_BillableHours, Me.D_HoursNonBillableClient, Me.D_HoursNonBillableMarketingPR, Me.D_HoursNonBillableInternal, Me.D_HoursTotal, Me.D_HoursNonBillableTimeOff, Me.D_HoursCharged, Me.D_BilledAndUnbilledRevenue, Me.D_AverageBillRate, Me.D_TargetBillRate, Me.TextBox10, Me.D_ProductivityPct})
        Me.gfDepartment.Name = "gfDepartment"
        '
        'D_TargetBillablePercent
        '
        Me.D_TargetBillablePercent.DataField = "TargetBillablePercent"
        Me.D_TargetBillablePercent.Height = 0.156!
        Me.D_TargetBillablePercent.Left = 2.625!
        Me.D_TargetBillablePercent.Name = "D_TargetBillablePercent"
        Me.D_TargetBillablePercent.OutputFormat = "0.0%"
        Me.D_TargetBillablePercent.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.D_TargetBillablePercent.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.D_TargetBillablePercent.SummaryGroup = "ghDepartment"
        Me.D_TargetBillablePercent.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TargetBillablePercent.Text = Nothing
        Me.D_TargetBillablePercent.Top = 0.063!
        Me.D_TargetBillablePercent.Width = 0.75!
        '
        'D_BillablePercentOfHoursWorked
        '
        Me.D_BillablePercentOfHoursWorked.DataField = "BillablePercentOfHoursWorked"
        Me.D_BillablePercentOfHoursWorked.Height = 0.156!
        Me.D_BillablePercentOfHoursWorked.Left = 3.375!
        Me.D_BillablePercentOfHoursWorked.Name = "D_BillablePercentOfHoursWorked"
        Me.D_BillablePercentOfHoursWorked.OutputFormat = "0.0%"
        Me.D_BillablePercentOfHoursWorked.Style = "text-align: right"
        Me.D_BillablePercentOfHoursWorked.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.D_BillablePercentOfHoursWorked.SummaryGroup = "ghDepartment"
        Me.D_BillablePercentOfHoursWorked.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_BillablePercentOfHoursWorked.Text = Nothing
        Me.D_BillablePercentOfHoursWorked.Top = 0.063!
        Me.D_BillablePercentOfHoursWorked.Width = 0.75!
        '
        'Line1
        '
        Me.Line1.Height = 0.0004305597!
        Me.Line1.Left = 3.375!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.02256944!
        Me.Line1.Width = 10.03!
        Me.Line1.X1 = 3.375!
        Me.Line1.X2 = 13.405!
        Me.Line1.Y1 = 0.02256944!
        Me.Line1.Y2 = 0.023!
        '
        'TextBox76
        '
        Me.TextBox76.DataField = "=""Subtotal for: "" + DepartmentName"
        Me.TextBox76.Height = 0.156!
        Me.TextBox76.Left = 0.175!
        Me.TextBox76.Name = "TextBox76"
        Me.TextBox76.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox76.Text = Nothing
        Me.TextBox76.Top = 0.063!
        Me.TextBox76.Width = 2.325!
        '
        'D_BillableHours
        '
        Me.D_BillableHours.DataField = "BillableHours"
        Me.D_BillableHours.Height = 0.156!
        Me.D_BillableHours.Left = 4.9!
        Me.D_BillableHours.Name = "D_BillableHours"
        Me.D_BillableHours.OutputFormat = "#,##0.00"
        Me.D_BillableHours.Style = "text-align: right"
        Me.D_BillableHours.SummaryGroup = "ghDepartment"
        Me.D_BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_BillableHours.Text = Nothing
        Me.D_BillableHours.Top = 0.06300001!
        Me.D_BillableHours.Width = 0.75!
        '
        'D_HoursNonBillableClient
        '
        Me.D_HoursNonBillableClient.DataField = "HoursNonBillableClient"
        Me.D_HoursNonBillableClient.Height = 0.156!
        Me.D_HoursNonBillableClient.Left = 5.65!
        Me.D_HoursNonBillableClient.Name = "D_HoursNonBillableClient"
        Me.D_HoursNonBillableClient.OutputFormat = "#,##0.00"
        Me.D_HoursNonBillableClient.Style = "text-align: right"
        Me.D_HoursNonBillableClient.SummaryGroup = "ghDepartment"
        Me.D_HoursNonBillableClient.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursNonBillableClient.Text = Nothing
        Me.D_HoursNonBillableClient.Top = 0.06300001!
        Me.D_HoursNonBillableClient.Width = 0.75!
        '
        'D_HoursNonBillableMarketingPR
        '
        Me.D_HoursNonBillableMarketingPR.DataField = "HoursNonBillableMarketingPR"
        Me.D_HoursNonBillableMarketingPR.Height = 0.156!
        Me.D_HoursNonBillableMarketingPR.Left = 6.4!
        Me.D_HoursNonBillableMarketingPR.Name = "D_HoursNonBillableMarketingPR"
        Me.D_HoursNonBillableMarketingPR.OutputFormat = "#,##0.00"
        Me.D_HoursNonBillableMarketingPR.Style = "text-align: right"
        Me.D_HoursNonBillableMarketingPR.SummaryGroup = "ghDepartment"
        Me.D_HoursNonBillableMarketingPR.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursNonBillableMarketingPR.Text = Nothing
        Me.D_HoursNonBillableMarketingPR.Top = 0.06300001!
        Me.D_HoursNonBillableMarketingPR.Width = 0.75!
        '
        'D_HoursNonBillableInternal
        '
        Me.D_HoursNonBillableInternal.DataField = "HoursNonBillableInternal"
        Me.D_HoursNonBillableInternal.Height = 0.156!
        Me.D_HoursNonBillableInternal.Left = 7.15!
        Me.D_HoursNonBillableInternal.Name = "D_HoursNonBillableInternal"
        Me.D_HoursNonBillableInternal.OutputFormat = "#,##0.00"
        Me.D_HoursNonBillableInternal.Style = "text-align: right"
        Me.D_HoursNonBillableInternal.SummaryGroup = "ghDepartment"
        Me.D_HoursNonBillableInternal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursNonBillableInternal.Text = Nothing
        Me.D_HoursNonBillableInternal.Top = 0.06300001!
        Me.D_HoursNonBillableInternal.Width = 0.75!
        '
        'D_HoursTotal
        '
        Me.D_HoursTotal.DataField = "HoursTotal"
        Me.D_HoursTotal.Height = 0.156!
        Me.D_HoursTotal.Left = 7.9!
        Me.D_HoursTotal.Name = "D_HoursTotal"
        Me.D_HoursTotal.OutputFormat = "#,##0.00"
        Me.D_HoursTotal.Style = "text-align: right"
        Me.D_HoursTotal.SummaryGroup = "ghDepartment"
        Me.D_HoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursTotal.Text = Nothing
        Me.D_HoursTotal.Top = 0.06300001!
        Me.D_HoursTotal.Width = 0.75!
        '
        'D_HoursNonBillableTimeOff
        '
        Me.D_HoursNonBillableTimeOff.DataField = "HoursNonBillableTimeOff"
        Me.D_HoursNonBillableTimeOff.Height = 0.156!
        Me.D_HoursNonBillableTimeOff.Left = 8.650001!
        Me.D_HoursNonBillableTimeOff.Name = "D_HoursNonBillableTimeOff"
        Me.D_HoursNonBillableTimeOff.OutputFormat = "#,##0.00"
        Me.D_HoursNonBillableTimeOff.Style = "text-align: right"
        Me.D_HoursNonBillableTimeOff.SummaryGroup = "ghDepartment"
        Me.D_HoursNonBillableTimeOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursNonBillableTimeOff.Text = Nothing
        Me.D_HoursNonBillableTimeOff.Top = 0.06300001!
        Me.D_HoursNonBillableTimeOff.Width = 0.75!
        '
        'D_HoursCharged
        '
        Me.D_HoursCharged.DataField = "HoursCharged"
        Me.D_HoursCharged.Height = 0.156!
        Me.D_HoursCharged.Left = 9.400001!
        Me.D_HoursCharged.Name = "D_HoursCharged"
        Me.D_HoursCharged.OutputFormat = "#,##0.00"
        Me.D_HoursCharged.Style = "text-align: right"
        Me.D_HoursCharged.SummaryGroup = "ghDepartment"
        Me.D_HoursCharged.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_HoursCharged.Text = Nothing
        Me.D_HoursCharged.Top = 0.06300001!
        Me.D_HoursCharged.Width = 0.75!
        '
        'D_BilledAndUnbilledRevenue
        '
        Me.D_BilledAndUnbilledRevenue.DataField = "BilledAndUnbilledRevenue"
        Me.D_BilledAndUnbilledRevenue.Height = 0.156!
        Me.D_BilledAndUnbilledRevenue.Left = 10.15!
        Me.D_BilledAndUnbilledRevenue.Name = "D_BilledAndUnbilledRevenue"
        Me.D_BilledAndUnbilledRevenue.OutputFormat = "#,##0.00"
        Me.D_BilledAndUnbilledRevenue.Style = "text-align: right"
        Me.D_BilledAndUnbilledRevenue.SummaryGroup = "ghDepartment"
        Me.D_BilledAndUnbilledRevenue.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_BilledAndUnbilledRevenue.Text = Nothing
        Me.D_BilledAndUnbilledRevenue.Top = 0.06300001!
        Me.D_BilledAndUnbilledRevenue.Width = 1.0!
        '
        'D_AverageBillRate
        '
        Me.D_AverageBillRate.DataField = "AverageBillRate"
        Me.D_AverageBillRate.Height = 0.156!
        Me.D_AverageBillRate.Left = 11.9!
        Me.D_AverageBillRate.Name = "D_AverageBillRate"
        Me.D_AverageBillRate.OutputFormat = "#,##0.00"
        Me.D_AverageBillRate.Style = "text-align: right"
        Me.D_AverageBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.D_AverageBillRate.SummaryGroup = "ghDepartment"
        Me.D_AverageBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_AverageBillRate.Text = Nothing
        Me.D_AverageBillRate.Top = 0.06300001!
        Me.D_AverageBillRate.Width = 0.75!
        '
        'D_TargetBillRate
        '
        Me.D_TargetBillRate.DataField = "TargetBillRate"
        Me.D_TargetBillRate.Height = 0.156!
        Me.D_TargetBillRate.Left = 11.15!
        Me.D_TargetBillRate.Name = "D_TargetBillRate"
        Me.D_TargetBillRate.OutputFormat = "#,##0.00"
        Me.D_TargetBillRate.Style = "text-align: right"
        Me.D_TargetBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.D_TargetBillRate.SummaryGroup = "ghDepartment"
        Me.D_TargetBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TargetBillRate.Text = Nothing
        Me.D_TargetBillRate.Top = 0.06300001!
        Me.D_TargetBillRate.Width = 0.75!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "DollarsWriteOff"
        Me.TextBox10.Height = 0.156!
        Me.TextBox10.Left = 12.65!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = "#,##0.00"
        Me.TextBox10.Style = "text-align: right"
        Me.TextBox10.SummaryGroup = "ghDepartment"
        Me.TextBox10.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.06300001!
        Me.TextBox10.Width = 0.75!
        '
        'D_ProductivityPct
        '
        Me.D_ProductivityPct.DataField = "ProductivePercentOfHoursWorked"
        Me.D_ProductivityPct.DistinctField = ""
        Me.D_ProductivityPct.Height = 0.156!
        Me.D_ProductivityPct.Left = 4.15!
        Me.D_ProductivityPct.Name = "D_ProductivityPct"
        Me.D_ProductivityPct.OutputFormat = "0.0%"
        Me.D_ProductivityPct.Style = "text-align: right"
        Me.D_ProductivityPct.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.D_ProductivityPct.SummaryGroup = "ghDepartment"
        Me.D_ProductivityPct.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_ProductivityPct.Text = Nothing
        Me.D_ProductivityPct.Top = 0.063!
        Me.D_ProductivityPct.Width = 0.75!
        '
        'ghManager
        '
        Me.ghManager.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox5})
        Me.ghManager.DataField = "ManagerKey"
        Me.ghManager.Height = 0.188!
        Me.ghManager.Name = "ghManager"
        Me.ghManager.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "ManagerName"
        Me.TextBox5.Height = 0.156!
        Me.TextBox5.Left = 0.35!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 2.65!
        '
        'gfManager
        '
        Me.gfManager.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox6, Me.Line3, Me.M_TargetBillablePercent, Me.M_BillablePercentOfHoursWorked, Me.M_BillableHours, Me.M_HoursNonBillableClient, Me.M_HoursNonBillableMarketingPR, Me.M_HoursNonBillableInternal, Me.M_HoursTotal, Me.M_HoursNonBillableTimeOff, Me.M_HoursCharged, Me.M_BilledAndUnbilledRevenue, Me.M_AverageBillRate, Me.M_TargetBillRate, Me.TextBox9, Me.M_ProductivityPct})
        Me.gfManager.Name = "gfManager"
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "=""Subtotal for: "" + ManagerName"
        Me.TextBox6.Height = 0.156!
        Me.TextBox6.Left = 0.35!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.063!
        Me.TextBox6.Width = 2.15!
        '
        'Line3
        '
        Me.Line3.Height = 0.0004305597!
        Me.Line3.Left = 3.375!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.02!
        Me.Line3.Width = 10.03!
        Me.Line3.X1 = 3.375!
        Me.Line3.X2 = 13.405!
        Me.Line3.Y1 = 0.02!
        Me.Line3.Y2 = 0.02043056!
        '
        'M_TargetBillablePercent
        '
        Me.M_TargetBillablePercent.DataField = "TargetBillablePercent"
        Me.M_TargetBillablePercent.Height = 0.156!
        Me.M_TargetBillablePercent.Left = 2.625!
        Me.M_TargetBillablePercent.Name = "M_TargetBillablePercent"
        Me.M_TargetBillablePercent.OutputFormat = "0.0%"
        Me.M_TargetBillablePercent.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.M_TargetBillablePercent.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.M_TargetBillablePercent.SummaryGroup = "ghManager"
        Me.M_TargetBillablePercent.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_TargetBillablePercent.Text = Nothing
        Me.M_TargetBillablePercent.Top = 0.063!
        Me.M_TargetBillablePercent.Width = 0.75!
        '
        'M_BillablePercentOfHoursWorked
        '
        Me.M_BillablePercentOfHoursWorked.DataField = "BillablePercentOfHoursWorked"
        Me.M_BillablePercentOfHoursWorked.Height = 0.156!
        Me.M_BillablePercentOfHoursWorked.Left = 3.375!
        Me.M_BillablePercentOfHoursWorked.Name = "M_BillablePercentOfHoursWorked"
        Me.M_BillablePercentOfHoursWorked.OutputFormat = "0.0%"
        Me.M_BillablePercentOfHoursWorked.Style = "text-align: right"
        Me.M_BillablePercentOfHoursWorked.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.M_BillablePercentOfHoursWorked.SummaryGroup = "ghManager"
        Me.M_BillablePercentOfHoursWorked.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_BillablePercentOfHoursWorked.Text = Nothing
        Me.M_BillablePercentOfHoursWorked.Top = 0.063!
        Me.M_BillablePercentOfHoursWorked.Width = 0.75!
        '
        'M_BillableHours
        '
        Me.M_BillableHours.DataField = "BillableHours"
        Me.M_BillableHours.Height = 0.156!
        Me.M_BillableHours.Left = 4.9!
        Me.M_BillableHours.Name = "M_BillableHours"
        Me.M_BillableHours.OutputFormat = "#,##0.00"
        Me.M_BillableHours.Style = "text-align: right"
        Me.M_BillableHours.SummaryGroup = "ghManager"
        Me.M_BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_BillableHours.Text = Nothing
        Me.M_BillableHours.Top = 0.06300001!
        Me.M_BillableHours.Width = 0.75!
        '
        'M_HoursNonBillableClient
        '
        Me.M_HoursNonBillableClient.DataField = "HoursNonBillableClient"
        Me.M_HoursNonBillableClient.Height = 0.156!
        Me.M_HoursNonBillableClient.Left = 5.65!
        Me.M_HoursNonBillableClient.Name = "M_HoursNonBillableClient"
        Me.M_HoursNonBillableClient.OutputFormat = "#,##0.00"
        Me.M_HoursNonBillableClient.Style = "text-align: right"
        Me.M_HoursNonBillableClient.SummaryGroup = "ghManager"
        Me.M_HoursNonBillableClient.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursNonBillableClient.Text = Nothing
        Me.M_HoursNonBillableClient.Top = 0.06300001!
        Me.M_HoursNonBillableClient.Width = 0.75!
        '
        'M_HoursNonBillableMarketingPR
        '
        Me.M_HoursNonBillableMarketingPR.DataField = "HoursNonBillableMarketingPR"
        Me.M_HoursNonBillableMarketingPR.Height = 0.156!
        Me.M_HoursNonBillableMarketingPR.Left = 6.4!
        Me.M_HoursNonBillableMarketingPR.Name = "M_HoursNonBillableMarketingPR"
        Me.M_HoursNonBillableMarketingPR.OutputFormat = "#,##0.00"
        Me.M_HoursNonBillableMarketingPR.Style = "text-align: right"
        Me.M_HoursNonBillableMarketingPR.SummaryGroup = "ghManager"
        Me.M_HoursNonBillableMarketingPR.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursNonBillableMarketingPR.Text = Nothing
        Me.M_HoursNonBillableMarketingPR.Top = 0.06300001!
        Me.M_HoursNonBillableMarketingPR.Width = 0.75!
        '
        'M_HoursNonBillableInternal
        '
        Me.M_HoursNonBillableInternal.DataField = "HoursNonBillableInternal"
        Me.M_HoursNonBillableInternal.Height = 0.156!
        Me.M_HoursNonBillableInternal.Left = 7.15!
        Me.M_HoursNonBillableInternal.Name = "M_HoursNonBillableInternal"
        Me.M_HoursNonBillableInternal.OutputFormat = "#,##0.00"
        Me.M_HoursNonBillableInternal.Style = "text-align: right"
        Me.M_HoursNonBillableInternal.SummaryGroup = "ghManager"
        Me.M_HoursNonBillableInternal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursNonBillableInternal.Text = Nothing
        Me.M_HoursNonBillableInternal.Top = 0.06300001!
        Me.M_HoursNonBillableInternal.Width = 0.75!
        '
        'M_HoursTotal
        '
        Me.M_HoursTotal.DataField = "HoursTotal"
        Me.M_HoursTotal.Height = 0.156!
        Me.M_HoursTotal.Left = 7.9!
        Me.M_HoursTotal.Name = "M_HoursTotal"
        Me.M_HoursTotal.OutputFormat = "#,##0.00"
        Me.M_HoursTotal.Style = "text-align: right"
        Me.M_HoursTotal.SummaryGroup = "ghManager"
        Me.M_HoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursTotal.Text = Nothing
        Me.M_HoursTotal.Top = 0.06300001!
        Me.M_HoursTotal.Width = 0.75!
        '
        'M_HoursNonBillableTimeOff
        '
        Me.M_HoursNonBillableTimeOff.DataField = "HoursNonBillableTimeOff"
        Me.M_HoursNonBillableTimeOff.Height = 0.156!
        Me.M_HoursNonBillableTimeOff.Left = 8.650001!
        Me.M_HoursNonBillableTimeOff.Name = "M_HoursNonBillableTimeOff"
        Me.M_HoursNonBillableTimeOff.OutputFormat = "#,##0.00"
        Me.M_HoursNonBillableTimeOff.Style = "text-align: right"
        Me.M_HoursNonBillableTimeOff.SummaryGroup = "ghManager"
        Me.M_HoursNonBillableTimeOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursNonBillableTimeOff.Text = Nothing
        Me.M_HoursNonBillableTimeOff.Top = 0.06300001!
        Me.M_HoursNonBillableTimeOff.Width = 0.75!
        '
        'M_HoursCharged
        '
        Me.M_HoursCharged.DataField = "HoursCharged"
        Me.M_HoursCharged.Height = 0.156!
        Me.M_HoursCharged.Left = 9.400001!
        Me.M_HoursCharged.Name = "M_HoursCharged"
        Me.M_HoursCharged.OutputFormat = "#,##0.00"
        Me.M_HoursCharged.Style = "text-align: right"
        Me.M_HoursCharged.SummaryGroup = "ghManager"
        Me.M_HoursCharged.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_HoursCharged.Text = Nothing
        Me.M_HoursCharged.Top = 0.06300001!
        Me.M_HoursCharged.Width = 0.75!
        '
        'M_BilledAndUnbilledRevenue
        '
        Me.M_BilledAndUnbilledRevenue.DataField = "BilledAndUnbilledRevenue"
        Me.M_BilledAndUnbilledRevenue.Height = 0.156!
        Me.M_BilledAndUnbilledRevenue.Left = 10.15!
        Me.M_BilledAndUnbilledRevenue.Name = "M_BilledAndUnbilledRevenue"
        Me.M_BilledAndUnbilledRevenue.OutputFormat = "#,##0.00"
        Me.M_BilledAndUnbilledRevenue.Style = "text-align: right"
        Me.M_BilledAndUnbilledRevenue.SummaryGroup = "ghManager"
        Me.M_BilledAndUnbilledRevenue.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_BilledAndUnbilledRevenue.Text = Nothing
        Me.M_BilledAndUnbilledRevenue.Top = 0.06300001!
        Me.M_BilledAndUnbilledRevenue.Width = 1.0!
        '
        'M_AverageBillRate
        '
        Me.M_AverageBillRate.DataField = "AverageBillRate"
        Me.M_AverageBillRate.Height = 0.156!
        Me.M_AverageBillRate.Left = 11.9!
        Me.M_AverageBillRate.Name = "M_AverageBillRate"
        Me.M_AverageBillRate.OutputFormat = "#,##0.00"
        Me.M_AverageBillRate.Style = "text-align: right"
        Me.M_AverageBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.M_AverageBillRate.SummaryGroup = "ghManager"
        Me.M_AverageBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_AverageBillRate.Text = Nothing
        Me.M_AverageBillRate.Top = 0.06300001!
        Me.M_AverageBillRate.Width = 0.75!
        '
        'M_TargetBillRate
        '
        Me.M_TargetBillRate.DataField = "TargetBillRate"
        Me.M_TargetBillRate.Height = 0.156!
        Me.M_TargetBillRate.Left = 11.15!
        Me.M_TargetBillRate.Name = "M_TargetBillRate"
        Me.M_TargetBillRate.OutputFormat = "#,##0.00"
        Me.M_TargetBillRate.Style = "text-align: right"
        Me.M_TargetBillRate.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.M_TargetBillRate.SummaryGroup = "ghManager"
        Me.M_TargetBillRate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_TargetBillRate.Text = Nothing
        Me.M_TargetBillRate.Top = 0.06300001!
        Me.M_TargetBillRate.Width = 0.75!
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "DollarsWriteOff"
        Me.TextBox9.Height = 0.156!
        Me.TextBox9.Left = 12.65!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = "#,##0.00"
        Me.TextBox9.Style = "text-align: right"
        Me.TextBox9.SummaryGroup = "ghManager"
        Me.TextBox9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.06300001!
        Me.TextBox9.Width = 0.75!
        '
        'M_ProductivityPct
        '
        Me.M_ProductivityPct.DataField = "ProductivePercentOfHoursWorked"
        Me.M_ProductivityPct.DistinctField = ""
        Me.M_ProductivityPct.Height = 0.156!
        Me.M_ProductivityPct.Left = 4.125!
        Me.M_ProductivityPct.Name = "M_ProductivityPct"
        Me.M_ProductivityPct.OutputFormat = "0.0%"
        Me.M_ProductivityPct.Style = "text-align: right"
        Me.M_ProductivityPct.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Avg
        Me.M_ProductivityPct.SummaryGroup = "ghManager"
        Me.M_ProductivityPct.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.M_ProductivityPct.Text = Nothing
        Me.M_ProductivityPct.Top = 0.063!
        Me.M_ProductivityPct.Width = 0.75!
        '
        'rptVELTELORChargeabilitySummary
        '
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 13.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.ghCompany)
        Me.Sections.Add(Me.ghDepartment)
        Me.Sections.Add(Me.ghManager)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.gfManager)
        Me.Sections.Add(Me.gfDepartment)
        Me.Sections.Add(Me.gfCompany)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt" &
            "; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-" &
            "size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13" &
            "pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtTargetBillablePercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursNonBillableClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursNonBillableInternal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursCharged, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAverageBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTargetBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProductivityPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TargetBillablePercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_HoursCharged, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_AverageBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TargetBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_ProductivityPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_TargetBillablePercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_HoursCharged, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_AverageBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_TargetBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C_ProductivyPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TargetBillablePercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_HoursCharged, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_AverageBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TargetBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_ProductivityPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_TargetBillablePercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_BillablePercentOfHoursWorked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursNonBillableClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursNonBillableMarketingPR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursNonBillableInternal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursNonBillableTimeOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_HoursCharged, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_BilledAndUnbilledRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_AverageBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_TargetBillRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.M_ProductivityPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
