Namespace Reports.StandardReports
Partial Public Class meldeVioChargeability
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(meldeVioChargeability))
        Me.D_NCHActual.Style = "text-align: right"
        Me.D_NCHActual.Text = Nothing
        CType(Me.D_NCHActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.D_NCHActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.D_NCPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_NCPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 4.092!
        CType(Me.D_NCPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_NCPlan"
        Me.D_NCPlan.OutputFormat = resources.GetString("D_NCPlan.OutputFormat")
        Me.D_NCPlan.Style = "text-align: right"
        Me.D_NCPlan.Text = Nothing
        CType(Me.D_NCPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.D_NCPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.txtNCHPercPlan_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtNCHPercPlan_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 4.521999!
        CType(Me.txtNCHPercPlan_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtNCHPercPlan_D"
        Me.txtNCHPercPlan_D.OutputFormat = resources.GetString("txtNCHPercPlan_D.OutputFormat")
        Me.txtNCHPercPlan_D.Style = "text-align: right"
        Me.txtNCHPercPlan_D.Text = Nothing
        CType(Me.txtNCHPercPlan_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.txtNCHPercPlan_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.txtNCHPercTotal_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtNCHPercTotal_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 4.952!
        CType(Me.txtNCHPercTotal_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtNCHPercTotal_D"
        Me.txtNCHPercTotal_D.OutputFormat = resources.GetString("txtNCHPercTotal_D.OutputFormat")
        Me.txtNCHPercTotal_D.Style = "text-align: right"
        Me.txtNCHPercTotal_D.Text = Nothing
        CType(Me.txtNCHPercTotal_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.txtNCHPercTotal_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurHoursTotal"
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 5.382!
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_TotActual"
        Me.D_TotActual.OutputFormat = resources.GetString("D_TotActual.OutputFormat")
        Me.D_TotActual.Style = "text-align: right"
        Me.D_TotActual.SummaryGroup = "ghDepartment"
        Me.D_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotActual.Text = Nothing
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.D_TotActual, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurHoursPlanAvailable"
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 5.812!
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_TotPlan"
        Me.D_TotPlan.OutputFormat = resources.GetString("D_TotPlan.OutputFormat")
        Me.D_TotPlan.Style = "text-align: right"
        Me.D_TotPlan.SummaryGroup = "ghDepartment"
        Me.D_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotPlan.Text = Nothing
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.D_TotPlan, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.txtPercTot_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtPercTot_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 6.242!
        CType(Me.txtPercTot_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtPercTot_D"
        Me.txtPercTot_D.OutputFormat = resources.GetString("txtPercTot_D.OutputFormat")
        Me.txtPercTot_D.Style = "text-align: right"
        Me.txtPercTot_D.Text = Nothing
        CType(Me.txtPercTot_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.txtPercTot_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.Line1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 2.980232E-08!
        CType(Me.Line1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 1.521!
        Me.Line1.LineWeight = 1.0!
        CType(Me.Line1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "Line1"
        CType(Me.Line1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.0!
        CType(Me.Line1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 17.42274!
        Me.Line1.X1 = 1.521!
        Me.Line1.X2 = 18.94374!
        Me.Line1.Y1 = 0.0!
        Me.Line1.Y2 = 2.980232E-08!
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurCHVariance"
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 3.231!
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox73"
        Me.TextBox73.OutputFormat = resources.GetString("TextBox73.OutputFormat")
        Me.TextBox73.Style = "text-align: right"
        Me.TextBox73.SummaryGroup = "ghDepartment"
        Me.TextBox73.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox73.Text = Nothing
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.TextBox73, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "=""Subtotal for: "" + DepartmentName"
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 0.0!
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox76"
        Me.TextBox76.Style = "font-style: italic; text-align: left; ddo-char-set: 1"
        Me.TextBox76.Text = Nothing
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.TextBox76, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 1.51!
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHours1"
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 7.112!
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox20"
        Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
        Me.TextBox20.Style = "text-align: right"
        Me.TextBox20.SummaryGroup = "ghDepartment"
        Me.TextBox20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox20.Text = Nothing
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox20, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHours2"
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 7.542!
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "text-align: right"
        Me.TextBox21.SummaryGroup = "ghDepartment"
        Me.TextBox21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox21.Text = Nothing
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06200001!
        CType(Me.TextBox21, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHours3"
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 7.97201!
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox22"
        Me.TextBox22.OutputFormat = resources.GetString("TextBox22.OutputFormat")
        Me.TextBox22.Style = "text-align: right"
        Me.TextBox22.SummaryGroup = "ghDepartment"
        Me.TextBox22.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox22.Text = Nothing
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06200001!
        CType(Me.TextBox22, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHours4"
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 8.402025!
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox23"
        Me.TextBox23.OutputFormat = resources.GetString("TextBox23.OutputFormat")
        Me.TextBox23.Style = "text-align: right"
        Me.TextBox23.SummaryGroup = "ghDepartment"
        Me.TextBox23.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox23.Text = Nothing
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06200001!
        CType(Me.TextBox23, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHours5"
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 8.832027!
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox24"
        Me.TextBox24.OutputFormat = resources.GetString("TextBox24.OutputFormat")
        Me.TextBox24.Style = "text-align: right"
        Me.TextBox24.SummaryGroup = "ghDepartment"
        Me.TextBox24.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox24.Text = Nothing
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06200001!
        CType(Me.TextBox24, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "CurNonBillableHoursTotal"
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 9.262028!
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox25"
        Me.TextBox25.OutputFormat = resources.GetString("TextBox25.OutputFormat")
        Me.TextBox25.Style = "text-align: right"
        Me.TextBox25.SummaryGroup = "ghDepartment"
        Me.TextBox25.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox25.Text = Nothing
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06200001!
        CType(Me.TextBox25, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.43!
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevHoursBillable"
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 9.692!
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_CHActual2"
        Me.D_CHActual2.OutputFormat = resources.GetString("D_CHActual2.OutputFormat")
        Me.D_CHActual2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.D_CHActual2.SummaryGroup = "ghDepartment"
        Me.D_CHActual2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_CHActual2.Text = Nothing
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_CHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevHoursPlanBillable"
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 10.149!
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_CHPlan2"
        Me.D_CHPlan2.OutputFormat = resources.GetString("D_CHPlan2.OutputFormat")
        Me.D_CHPlan2.Style = "text-align: right"
        Me.D_CHPlan2.SummaryGroup = "ghDepartment"
        Me.D_CHPlan2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_CHPlan2.Text = Nothing
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_CHPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtCHPercOfPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtCHPercOfPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 10.603!
        CType(Me.txtCHPercOfPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtCHPercOfPlan_D2"
        Me.txtCHPercOfPlan_D2.OutputFormat = resources.GetString("txtCHPercOfPlan_D2.OutputFormat")
        Me.txtCHPercOfPlan_D2.Style = "text-align: right"
        Me.txtCHPercOfPlan_D2.Text = Nothing
        CType(Me.txtCHPercOfPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtCHPercOfPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 11.057!
        CType(Me.txtCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtCHPercTotal_D2"
        Me.txtCHPercTotal_D2.OutputFormat = resources.GetString("txtCHPercTotal_D2.OutputFormat")
        Me.txtCHPercTotal_D2.Style = "text-align: right"
        Me.txtCHPercTotal_D2.Text = Nothing
        CType(Me.txtCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevCHVariance"
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 11.511!
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox100"
        Me.TextBox100.OutputFormat = resources.GetString("TextBox100.OutputFormat")
        Me.TextBox100.Style = "text-align: right"
        Me.TextBox100.SummaryGroup = "ghDepartment"
        Me.TextBox100.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox100.Text = Nothing
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox100, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.D_NCHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_NCHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 11.965!
        CType(Me.D_NCHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_NCHActual2"
        Me.D_NCHActual2.OutputFormat = resources.GetString("D_NCHActual2.OutputFormat")
        Me.D_NCHActual2.Style = "text-align: right"
        Me.D_NCHActual2.Text = Nothing
        CType(Me.D_NCHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_NCHActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.D_NCPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_NCPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 12.419!
        CType(Me.D_NCPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_NCPlan2"
        Me.D_NCPlan2.OutputFormat = resources.GetString("D_NCPlan2.OutputFormat")
        Me.D_NCPlan2.Style = "text-align: right"
        Me.D_NCPlan2.Text = Nothing
        CType(Me.D_NCPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_NCPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtNCHPercPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtNCHPercPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 12.873!
        CType(Me.txtNCHPercPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtNCHPercPlan_D2"
        Me.txtNCHPercPlan_D2.OutputFormat = resources.GetString("txtNCHPercPlan_D2.OutputFormat")
        Me.txtNCHPercPlan_D2.Style = "text-align: right"
        Me.txtNCHPercPlan_D2.Text = Nothing
        CType(Me.txtNCHPercPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtNCHPercPlan_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtNCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtNCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 13.327!
        CType(Me.txtNCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtNCHPercTotal_D2"
        Me.txtNCHPercTotal_D2.OutputFormat = resources.GetString("txtNCHPercTotal_D2.OutputFormat")
        Me.txtNCHPercTotal_D2.Style = "text-align: right"
        Me.txtNCHPercTotal_D2.Text = Nothing
        CType(Me.txtNCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtNCHPercTotal_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevHoursTotal"
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 13.7711!
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_TotActual2"
        Me.D_TotActual2.OutputFormat = resources.GetString("D_TotActual2.OutputFormat")
        Me.D_TotActual2.Style = "text-align: right"
        Me.D_TotActual2.SummaryGroup = "ghDepartment"
        Me.D_TotActual2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotActual2.Text = Nothing
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_TotActual2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevHoursPlanAvailable"
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 14.236!
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "D_TotPlan2"
        Me.D_TotPlan2.OutputFormat = resources.GetString("D_TotPlan2.OutputFormat")
        Me.D_TotPlan2.Style = "text-align: right"
        Me.D_TotPlan2.SummaryGroup = "ghDepartment"
        Me.D_TotPlan2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.D_TotPlan2.Text = Nothing
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.D_TotPlan2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtPercTot_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtPercTot_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 14.69!
        CType(Me.txtPercTot_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtPercTot_D2"
        Me.txtPercTot_D2.OutputFormat = resources.GetString("txtPercTot_D2.OutputFormat")
        Me.txtPercTot_D2.Style = "text-align: right"
        Me.txtPercTot_D2.Text = Nothing
        CType(Me.txtPercTot_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtPercTot_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHours1"
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 15.598!
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox108"
        Me.TextBox108.OutputFormat = resources.GetString("TextBox108.OutputFormat")
        Me.TextBox108.Style = "text-align: right"
        Me.TextBox108.SummaryGroup = "ghDepartment"
        Me.TextBox108.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox108.Text = Nothing
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox108, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHours2"
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 16.052!
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox109"
        Me.TextBox109.OutputFormat = resources.GetString("TextBox109.OutputFormat")
        Me.TextBox109.Style = "text-align: right"
        Me.TextBox109.SummaryGroup = "ghDepartment"
        Me.TextBox109.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox109.Text = Nothing
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox109, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHours3"
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 16.506!
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox110"
        Me.TextBox110.OutputFormat = resources.GetString("TextBox110.OutputFormat")
        Me.TextBox110.Style = "text-align: right"
        Me.TextBox110.SummaryGroup = "ghDepartment"
        Me.TextBox110.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox110.Text = Nothing
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox110, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHours4"
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 16.96!
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox111"
        Me.TextBox111.OutputFormat = resources.GetString("TextBox111.OutputFormat")
        Me.TextBox111.Style = "text-align: right"
        Me.TextBox111.SummaryGroup = "ghDepartment"
        Me.TextBox111.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox111.Text = Nothing
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox111, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHours5"
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 17.414!
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox112"
        Me.TextBox112.OutputFormat = resources.GetString("TextBox112.OutputFormat")
        Me.TextBox112.Style = "text-align: right"
        Me.TextBox112.SummaryGroup = "ghDepartment"
        Me.TextBox112.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox112.Text = Nothing
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox112, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "PrevNonBillableHoursTotal"
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 17.868!
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "TextBox113"
        Me.TextBox113.OutputFormat = resources.GetString("TextBox113.OutputFormat")
        Me.TextBox113.Style = "text-align: right"
        Me.TextBox113.SummaryGroup = "ghDepartment"
        Me.TextBox113.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox113.Text = Nothing
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.TextBox113, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        CType(Me.txtPercTotAlloc_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.16!
        CType(Me.txtPercTotAlloc_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 6.682!
        CType(Me.txtPercTotAlloc_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtPercTotAlloc_D"
        Me.txtPercTotAlloc_D.OutputFormat = resources.GetString("txtPercTotAlloc_D.OutputFormat")
        Me.txtPercTotAlloc_D.Style = "text-align: right"
        Me.txtPercTotAlloc_D.Text = Nothing
        CType(Me.txtPercTotAlloc_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.062!
        CType(Me.txtPercTotAlloc_D, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4300003!
        CType(Me.txtPercTotAlloc_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
        CType(Me.txtPercTotAlloc_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 15.144!
        CType(Me.txtPercTotAlloc_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "txtPercTotAlloc_D2"
        Me.txtPercTotAlloc_D2.OutputFormat = resources.GetString("txtPercTotAlloc_D2.OutputFormat")
        Me.txtPercTotAlloc_D2.Style = "text-align: right"
        Me.txtPercTotAlloc_D2.Text = Nothing
        CType(Me.txtPercTotAlloc_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.06!
        CType(Me.txtPercTotAlloc_D2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.4540002!
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 18.34167!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: b" & _
                    "old; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtHoursBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanChargeable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanNonChargeable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox72, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanChargeable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanNonChargeable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox65, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox66, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox67, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox68, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox69, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox70, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox75, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_CHPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_GT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_GT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox82, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCHActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_NCPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_GT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_GT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GT_TotPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_GT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox90, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox91, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox92, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox93, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox94, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox95, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc_GT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc_GT2, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.txtCurMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonBillableCustomerID3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPrevMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox50, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID2_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID3_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID4_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonbillableCustomerID5_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox59, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_NCHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.O_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox74, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc_O, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCHActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox73, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_CHPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercOfPlan_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCHPercTotal_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox100, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCHActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_NCPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercPlan_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNCHPercTotal_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotActual2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.D_TotPlan2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTot_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox108, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox109, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox110, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox111, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox112, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox113, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc_D, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercTotAlloc_D2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
End Namespace
