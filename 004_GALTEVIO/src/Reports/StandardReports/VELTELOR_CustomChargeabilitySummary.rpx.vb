' Adds derived ratios to a chargeability summary section report at each group footer (manager,
' department, company) and the report footer. Each BeforePrint handler reads that level's summed
' text boxes and writes average bill rate, billable percent of hours worked and productivity
' percent, dividing through m.SafeDiv with 0.0 as its third argument. ReportStart sets the layout
' and decides whether the department grouping is shown.
Namespace Reports.StandardReports
Partial Public Class rptVELTELORChargeabilitySummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' C_BillableHours is read as both numerator and divisor at company level, while the three
    ''' percent boxes declared here are written by the footer handlers.
    ''' </summary>
    Private WithEvents C_BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_BillablePercentOfHoursWorked As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_BillablePercentOfHoursWorked As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_BillablePercentOfHoursWorked As GrapeCity.ActiveReports.SectionReportModel.TextBox

  Private Sub Detail_Format(sender As System.Object, e As System.EventArgs) Handles Detail.Format

  End Sub
  Private Sub gfManager_BeforePrint(sender As System.Object, e As System.EventArgs) Handles gfManager.BeforePrint

    ' Example: revenue 4500 over 30 billable hours gives a rate of 150, and 30 billable of 40
    ' total hours gives 0.75.
    M_AverageBillRate.Value = m.SafeDiv(M_BilledAndUnbilledRevenue.Value, M_BillableHours.Value, 0.0)
    M_BillablePercentOfHoursWorked.Value = m.SafeDiv(M_BillableHours.Value, M_HoursTotal.Value, 0.0)
    ' Productivity counts every hour not booked as non-billable client or internal time: (40 - 4 -
    ' 6) / 40 = 0.75.
    M_ProductivityPct.Value = m.SafeDiv(M_HoursTotal.Value - M_HoursNonBillableClient.Value - M_HoursNonBillableInternal.Value, M_HoursTotal.Value, 0.0)

  End Sub
  Private Sub gfDepartment_BeforePrint(sender As System.Object, e As System.EventArgs) Handles gfDepartment.BeforePrint
    D_AverageBillRate.Value = m.SafeDiv(D_BilledAndUnbilledRevenue.Value, D_BillableHours.Value, 0.0)

    D_BillablePercentOfHoursWorked.Value = m.SafeDiv(D_BillableHours.Value, D_HoursTotal.Value, 0.0)

    D_ProductivityPct.Value = m.SafeDiv(D_HoursTotal.Value - D_HoursNonBillableClient.Value - D_HoursNonBillableInternal.Value, D_HoursTotal.Value, 0.0)

  End Sub

  Private Sub gfCompany_BeforePrint(sender As System.Object, e As System.EventArgs) Handles gfCompany.BeforePrint
    C_AverageBillRate.Value = m.SafeDiv(C_BilledAndUnbilledRevenue.Value, C_BillableHours.Value, 0.0)

    C_BillablePercentOfHoursWorked.Value = m.SafeDiv(C_BillableHours.Value, C_HoursTotal.Value, 0.0)


    ' The result goes into C_ProductivyPct, spelled as it stands, so a rename must match that
    ' control.
    C_ProductivyPct.Value = m.SafeDiv(C_HoursTotal.Value - C_HoursNonBillableClient.Value - C_HoursNonBillableInternal.Value, C_HoursTotal.Value, 0.0)

  End Sub

  Private Sub ReportFooter_BeforePrint(sender As System.Object, e As System.EventArgs) Handles ReportFooter.BeforePrint

    ' Same three formulas applied to the whole report's totals.
    GT_AverageBillRate.Value = m.SafeDiv(GT_BilledAndUnbilledRevenue.Value, GT_BillableHours.Value, 0.0)

    GT_BillablePercentOfHoursWorked.Value = m.SafeDiv(GT_BillableHours.Value, GT_HoursTotal.Value, 0.0)

    GT_ProductivityPct.Value = m.SafeDiv(GT_HoursTotal.Value - GT_HoursNonBillableClient.Value - GT_HoursNonBillableInternal.Value, GT_HoursTotal.Value, 0.0)

  End Sub

  Private Sub rptChargeabilitySummary_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart

    setLayout(Me, localize("|35969|Custom Chargeability Summary|"), 1, "", 1, Nothing, "")
    ghCompany.Visible = True
    gfCompany.Visible = True

    ' Company grouping is always visible; the department header and footer pair is shown only when
    ' UseDepartment is set.
    If UseDepartment Then

      ghDepartment.Visible = True
      gfDepartment.Visible = True
    Else

      ghDepartment.Visible = False
      gfDepartment.Visible = False
    End If
  End Sub

End Class
End Namespace
