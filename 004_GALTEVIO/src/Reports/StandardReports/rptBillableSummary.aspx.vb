' Computes the derived figures of a billable-hours summary report as its sections are laid out.
' Detail rows take their ratios from the raw data fields. Each group footer and the report footer
' subtract chargeable from total to get non-chargeable actual and plan, then build the same
' percentage set from those values through m.SafeDiv, each call passing 0.0 as its third argument.
' ReportStart sets the title and layout before any section is formatted.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptBillableSummary
    Inherits ActiveReportBase

    ''' <summary>
    ''' Ratios read the data fields directly, while the two differences on the last lines read the
    ''' bound text boxes. For example, HoursTotal 50 and HoursBillable 30 give a non-chargeable
    ''' actual of 20. With HoursPlanAvailable 60 and HoursPlanBillable 40, the non-chargeable plan
    ''' is also 20, so the non-chargeable ratio is 20 over 20.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        txtCHPercOfPlan.Value = m.SafeDiv(Fields("HoursBillable").Value, Fields("HoursPlanBillable").Value, 0.0)
        txtCHPercTotal.Value = m.SafeDiv(Fields("HoursBillable").Value, Fields("HoursTotal").Value, 0.0)
        txtNCHPercPlan.Value = m.SafeDiv(Fields("HoursTotal").Value - Fields("HoursBillable").Value, Fields("HoursPlanAvailable").Value - Fields("HoursPlanBillable").Value, 0.0)
        txtNCHPercTotal.Value = m.SafeDiv(Fields("HoursTotal").Value - Fields("HoursBillable").Value, Fields("HoursTotal").Value, 0.0)
        txtPercTot.Value = m.SafeDiv(Fields("HoursTotal").Value, Fields("HoursPlanAvailable").Value, 0.0)
        txtPlanPerc.Value = m.SafeDiv(Fields("HoursPlanBillable").Value, Fields("HoursPlanAvailable").Value, 0.0)
        txtNCActual.Value = txtHoursTotal.Value - txtHoursBillable.Value
        txtPlanNonChargeable.Value = txtPlanTotal.Value - txtPlanChargeable.Value
    End Sub

    Private Sub gfGroup1_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles gfGroup1.BeforePrint
        ' The two subtractions must run before the percentages, because the non-chargeable ratios
        ' below read g1_NCActual and g1_NCPlan; reversing the order would divide values not yet
        ' set for this group.
        g1_NCActual.Value = g1_TotActual.Value - g1_CHActual.Value
        g1_NCPlan.Value = g1_TotPlan.Value - g1_CHPlan.Value
        g1_CHPercOfPlan.Value = m.SafeDiv(g1_CHActual.Value, g1_CHPlan.Value, 0.0)
        g1_CHPercTot.Value = m.SafeDiv(g1_CHActual.Value, g1_TotActual.Value, 0.0)
        g1_NCPercPlan.Value = m.SafeDiv(g1_NCActual.Value, g1_NCPlan.Value, 0.0)
        g1_NCPercTot.Value = m.SafeDiv(g1_NCActual.Value, g1_TotActual.Value, 0.0)
        g1_PercTot.Value = m.SafeDiv(g1_TotActual.Value, g1_TotPlan.Value, 0.0)
        g1_PlanPerc.Value = m.SafeDiv(g1_CHPlan.Value, g1_TotPlan.Value, 0.0)
    End Sub

    Private Sub gfGroup2_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles gfGroup2.BeforePrint
        ' Same calculation as the first group footer, using the g2_ controls; the differences come
        ' first because the non-chargeable ratios read them.
        g2_NCActual.Value = g2_TotActual.Value - g2_CHActual.Value
        g2_NCPlan.Value = g2_TotPlan.Value - g2_CHPlan.Value
        g2_CHPercOfPlan.Value = m.SafeDiv(g2_CHActual.Value, g2_CHPlan.Value, 0.0)
        g2_CHPercTotal.Value = m.SafeDiv(g2_CHActual.Value, g2_TotActual.Value, 0.0)
        g2_NCHPercPlan.Value = m.SafeDiv(g2_NCActual.Value, g2_NCPlan.Value, 0.0)
        g2_NCHPercTotal.Value = m.SafeDiv(g2_NCActual.Value, g2_TotActual.Value, 0.0)
        g2_PercTot.Value = m.SafeDiv(g2_TotActual.Value, g2_TotPlan.Value, 0.0)
        g2_PlanPerc.Value = m.SafeDiv(g2_CHPlan.Value, g2_TotPlan.Value, 0.0)

    End Sub

    Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.BeforePrint
        ' Grand totals follow the group pattern: subtract first, then build the ratios from the
        ' GT_ controls.
        GT_NCActual.Value = GT_TotActual.Value - GT_CHActual.Value
        GT_NCPlan.Value = GT_TotPlan.Value - GT_CHPlan.Value
        txtCHPercOfPlan_GT.Value = m.SafeDiv(GT_CHActual.Value, GT_CHPlan.Value, 0.0)
        txtCHPercTotal_GT.Value = m.SafeDiv(GT_CHActual.Value, GT_TotActual.Value, 0.0)
        txtNCHPercPlan_GT.Value = m.SafeDiv(GT_NCActual.Value, GT_NCPlan.Value, 0.0)
        txtNCHPercTotal_GT.Value = m.SafeDiv(GT_NCActual.Value, GT_TotActual.Value, 0.0)
        txtPercTot_GT.Value = m.SafeDiv(GT_TotActual.Value, GT_TotPlan.Value, 0.0)
        txtPlanPerc_GT.Value = m.SafeDiv(GT_CHPlan.Value, GT_TotPlan.Value, 0.0)
    End Sub

    Private Sub rptBillableSummary_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The title goes through localize before setLayout receives it, so the heading follows the
        ' localized text for that key.
        Me.setLayout(Me, localize("|37320|Billable Summary - Hours|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub gfGroup3_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles gfGroup3.BeforePrint
        ' Third group level, with the same order as the others: non-chargeable actual and plan
        ' first, since g3_NCPercPlan and g3_NCPercTotal depend on them.
        g3_NCActual.Value = g3_TotActual.Value - g3_CHActual.Value
        g3_NCPlan.Value = g3_TotPlan.Value - g3_CHPlan.Value
        g3_CHPercOfPlan.Value = m.SafeDiv(g3_CHActual.Value, g3_CHPlan.Value, 0.0)
        g3_CHPercTot.Value = m.SafeDiv(g3_CHActual.Value, g3_TotActual.Value, 0.0)
        g3_NCPercPlan.Value = m.SafeDiv(g3_NCActual.Value, g3_NCPlan.Value, 0.0)
        g3_NCPercTotal.Value = m.SafeDiv(g3_NCActual.Value, g3_TotActual.Value, 0.0)
        g3_PercTot.Value = m.SafeDiv(g3_TotActual.Value, g3_TotPlan.Value, 0.0)
        g3_PlanPerc.Value = m.SafeDiv(g3_CHPlan.Value, g3_TotPlan.Value, 0.0)
    End Sub

End Class
End Namespace
