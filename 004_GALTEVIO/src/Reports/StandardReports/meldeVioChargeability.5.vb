' Fills in the derived figures of a chargeability report: each section event reads hour values,
' computes non-chargeable differences and ratios, and writes them into text boxes before the
' section renders. The Detail section works from the Fields of the current row. The department,
' office and report footers work from the values already held in their own D_, O_ and GT_
' controls. Each calculation runs twice, once for the Cur fields or unsuffixed controls and once
' for the Prev fields or controls ending in 2, except in the office footer, which has only the
' first set.
Namespace Reports.StandardReports

    Partial Public Class meldeVioChargeability
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase



#Region "Designer Control variables"

#End Region

        ''' <summary>
        ''' Runs for each detail row; every ratio goes through m.SafeDiv with 0.0 as its third
        ''' argument, and each non-chargeable figure is the total minus the billable hours.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            txtCHPercOfPlan.Value = m.SafeDiv(Fields("CurHoursBillable").Value, Fields("CurHoursPlanBillable").Value, 0.0)
            txtCHPercTotal.Value = m.SafeDiv(Fields("CurHoursBillable").Value, Fields("CurHoursTotal").Value, 0.0)
            ' Both arguments are differences, so with CurHoursTotal 40, CurHoursBillable 30,
            ' CurHoursPlanAvailable 160 and CurHoursPlanBillable 120 the arguments become 10 and
            ' 40.
            txtNCHPercPlan.Value = m.SafeDiv((Fields("CurHoursTotal").Value - Fields("CurHoursBillable").Value), (Fields("CurHoursPlanAvailable").Value - Fields("CurHoursPlanBillable").Value), 0.0)
            txtNCHPercTotal.Value = m.SafeDiv((Fields("CurHoursTotal").Value - Fields("CurHoursBillable").Value), Fields("CurHoursTotal").Value, 0.0)
            ' These two subtractions read the Values the text boxes already hold for this row
            ' rather than Fields, so those controls must be filled before Format runs.
            txtPlanNonChargeable.Value = txtPlanTotal.Value - txtPlanChargeable.Value
            txtNCHActual.Value = txtHoursTotal.Value - txtHoursBillable.Value
            txtPercTot.Value = m.SafeDiv((Fields("CurHoursTotal").Value), Fields("CurHoursPlanAvailable").Value, 0.0)
            txtPercTotAlloc.Value = m.SafeDiv(Fields("CurHoursBillable").Value, Fields("CurHoursPlanAvailable").Value, 0.0)


            ' The same eight calculations are repeated for the Prev fields and the controls
            ' suffixed 2; keep both blocks in step when changing either.
            txtCHPercOfPlan2.Value = m.SafeDiv(Fields("PrevHoursBillable").Value, Fields("PrevHoursPlanBillable").Value, 0.0)
            txtCHPercTotal2.Value = m.SafeDiv(Fields("PrevHoursBillable").Value, Fields("PrevHoursTotal").Value, 0.0)
            txtNCHPercPlan2.Value = m.SafeDiv((Fields("PrevHoursTotal").Value - Fields("PrevHoursBillable").Value), (Fields("PrevHoursPlanAvailable").Value - Fields("PrevHoursPlanBillable").Value), 0.0)
            txtNCHPercTotal2.Value = m.SafeDiv((Fields("PrevHoursTotal").Value - Fields("PrevHoursBillable").Value), Fields("PrevHoursTotal").Value, 0.0)
            txtPlanNonChargeable2.Value = txtPlanTotal2.Value - txtPlanChargeable2.Value
            txtNCHActual2.Value = txtHoursTotal2.Value - txtHoursBillable2.Value
            txtPercTot2.Value = m.SafeDiv((Fields("PrevHoursTotal").Value), Fields("PrevHoursPlanAvailable").Value, 0.0)
            txtPercTotAlloc2.Value = m.SafeDiv(Fields("PrevHoursBillable").Value, Fields("PrevHoursPlanAvailable").Value, 0.0)
        End Sub


        Private Sub gfDepartment_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfDepartment.BeforePrint
            ' The non-chargeable plan and actual values are written first because the ratios below
            ' read D_NCPlan and D_NCHActual back; moving these lines later would divide by
            ' whatever those controls held before.
            D_NCPlan.Value = D_TotPlan.Value - D_CHPlan.Value
            D_NCHActual.Value = D_TotActual.Value - D_CHActual.Value
            txtCHPercOfPlan_D.Value = m.SafeDiv(D_CHPlan.Value, D_CHActual.Value, 0.0)
            txtCHPercTotal_D.Value = m.SafeDiv(D_CHPlan.Value, D_TotPlan.Value, 0.0)
            txtNCHPercPlan_D.Value = m.SafeDiv(D_NCPlan.Value, D_NCHActual.Value, 0.0)
            txtNCHPercTotal_D.Value = m.SafeDiv(D_NCPlan.Value, D_TotPlan.Value, 0.0)
            txtPercTot_D.Value = m.SafeDiv((D_TotPlan.Value), D_TotActual.Value, 0.0)
            txtPercTotAlloc_D.Value = m.SafeDiv(D_CHActual.Value, D_TotPlan.Value, 0.0)


            ' Second-period copy of the department figures, using the controls suffixed 2.
            D_NCPlan2.Value = D_TotPlan2.Value - D_CHPlan2.Value
            D_NCHActual2.Value = D_TotActual2.Value - D_CHActual2.Value
            txtCHPercOfPlan_D2.Value = m.SafeDiv(D_CHPlan2.Value, D_CHActual2.Value, 0.0)
            txtCHPercTotal_D2.Value = m.SafeDiv(D_CHPlan2.Value, D_TotPlan2.Value, 0.0)
            txtNCHPercPlan_D2.Value = m.SafeDiv(D_NCPlan2.Value, D_NCHActual2.Value, 0.0)
            txtNCHPercTotal_D2.Value = m.SafeDiv(D_NCPlan2.Value, D_TotPlan2.Value, 0.0)
            txtPercTot_D2.Value = m.SafeDiv((D_TotPlan2.Value), D_TotActual2.Value, 0.0)
            txtPercTotAlloc_D2.Value = m.SafeDiv(D_CHActual2.Value, D_TotPlan2.Value, 0.0)
        End Sub

        Private Sub gfOffice_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfOffice.BeforePrint
            ' The office totals follow the department pattern with O_ controls, but only for the
            ' first period; no values suffixed 2 are computed here.
            O_NCPlan.Value = O_TotPlan.Value - O_CHPlan.Value
            O_NCHActual.Value = O_TotActual.Value - O_CHActual.Value
            txtCHPercOfPlan_O.Value = m.SafeDiv(O_CHPlan.Value, O_CHActual.Value, 0.0)
            txtCHPercTotal_O.Value = m.SafeDiv(O_CHPlan.Value, O_TotPlan.Value, 0.0)
            txtNCHPercPlan_O.Value = m.SafeDiv(O_NCPlan.Value, O_NCHActual.Value, 0.0)
            txtNCHPercTotal_O.Value = m.SafeDiv(O_NCPlan.Value, O_TotPlan.Value, 0.0)
            txtPercTot_O.Value = m.SafeDiv((O_TotPlan.Value), O_TotActual.Value, 0.0)
            txtPercTotAlloc_O.Value = m.SafeDiv(O_CHActual.Value, O_TotPlan.Value, 0.0)

        End Sub

        Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.BeforePrint
            ' Grand totals are computed once, when the report footer prints; as in the group
            ' footers, GT_NCPlan and GT_NCHActual must be set before the ratios that read them.
            GT_NCPlan.Value = GT_TotPlan.Value - GT_CHPlan.Value
            GT_NCHActual.Value = GT_TotActual.Value - GT_CHActual.Value
            txtCHPercOfPlan_GT.Value = m.SafeDiv(GT_CHPlan.Value, GT_CHActual.Value, 0.0)
            txtCHPercTotal_GT.Value = m.SafeDiv(GT_CHPlan.Value, GT_TotPlan.Value, 0.0)
            txtNCHPercPlan_GT.Value = m.SafeDiv(GT_NCPlan.Value, GT_NCHActual.Value, 0.0)
            txtNCHPercTotal_GT.Value = m.SafeDiv(GT_NCPlan.Value, GT_TotPlan.Value, 0.0)
            txtPercTot_GT.Value = m.SafeDiv((GT_TotPlan.Value), GT_TotActual.Value, 0.0)
            txtPercTotAlloc_GT.Value = m.SafeDiv(GT_CHActual.Value, GT_TotPlan.Value, 0.0)


            ' Second-period grand totals from the GT_ controls suffixed 2.
            GT_NCPlan2.Value = GT_TotPlan2.Value - GT_CHPlan2.Value
            GT_NCHActual2.Value = GT_TotActual2.Value - GT_CHActual2.Value
            txtCHPercOfPlan_GT2.Value = m.SafeDiv(GT_CHPlan2.Value, GT_CHActual2.Value, 0.0)
            txtCHPercTotal_GT2.Value = m.SafeDiv(GT_CHPlan2.Value, GT_TotPlan2.Value, 0.0)
            txtNCHPercPlan_GT2.Value = m.SafeDiv(GT_NCPlan2.Value, GT_NCHActual2.Value, 0.0)
            txtNCHPercTotal_GT2.Value = m.SafeDiv(GT_NCPlan2.Value, GT_TotPlan2.Value, 0.0)
            txtPercTot_GT2.Value = m.SafeDiv((GT_TotPlan2.Value), GT_TotActual2.Value, 0.0)
            txtPercTotAlloc_GT2.Value = m.SafeDiv(GT_CHActual2.Value, GT_TotPlan2.Value, 0.0)
        End Sub

        Private Sub meldeVioChargeability_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            ' Applies the shared layout with the custom title before group visibility is set.
            setLayout(Me, customReportTitle, 1, "", 1, Nothing, "")

            ' A group's header and footer are always toggled together, so each group is either
            ' fully shown or fully hidden.
            If UseOffice Then
                ghOffice.Visible = True
                gfOffice.Visible = True
                If UseDepartment Then
                    ghDepartment.Visible = True
                    gfDepartment.Visible = True
                Else
                    ghDepartment.Visible = False
                    gfDepartment.Visible = False
                End If
            Else
                ghOffice.Visible = False
                gfOffice.Visible = False
            End If

            ' This block runs after the one above whatever UseOffice is, so department visibility
            ' ends up following UseDepartment alone; for example, UseOffice False with
            ' UseDepartment True still shows the department group.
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
