' Builds a report of chargeable and non-chargeable hours, actual against plan, at person,
' department, office and grand-total levels. ReportStart shows or hides the office and department
' groups and binds them to their key fields. Detail_Format computes each row's ratios from the
' bound fields. Each group footer and the report footer first derive non-chargeable hours as total
' minus chargeable, then compute the same six ratios from those values, all through SafeDiv on the
' shared k instance.
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Public Class rptChargeabilitySummary
    ''' <summary>
    ''' Shared utilities instance; every ratio in this report goes through its SafeDiv with 0.0 as
    ''' the third argument.
    ''' </summary>
    Private k As GALTEVIO.Framework.Utilities = m
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The argument pairs each control name with its caption text, a stringKey and French,
        ' Spanish and German texts; entries with empty braces carry no caption data.
        loadLanguage("{'txtPlanChargeable':{},'TextBox18':{'FR':'% de Total','stringKey':33957,'text':'% of Total','ES':'% del total','DE':'% der Gesamtsumme'},'txtNCHPercPlan_D':{},'TextBox14':{'FR':'Plan','stringKey':33958,'text':'Plan','ES':'Plan','DE':'Plan'},'TextBox15':{'FR':'Réelle','stringKey':33959,'text':'Actual','ES':'Real','DE':'Aktuell'},'TextBox16':{'FR':'% du plan','stringKey':33961,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'TextBox17':{'FR':'Heures non payantes','stringKey':33960,'text':'Non Chargeable Hours','ES':'Horas no cobrables','DE':'Nicht kostenpflichtige Stunden'},'TextBox13':{'text':'% of Total','stringKey':33957},'TextBox4':{'FR':'% du plan','stringKey':33961,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'D_NCPlan':{},'txtCHPercOfPlan_D':{},'txtCHPercTotal':{},'O_CHPlan':{},'Field7':{'FR':'Personne','stringKey':33962,'text':'Person','ES':'Persona','DE':'Person'},'txtCHPercOfPlan_O':{},'O_CHActual':{},'TextBox2':{},'GT_CHPlan':{},'txtCHPercTotal_O':{},'txtNCHPercPlan_GT':{},'txtNCHPercTotal_D':{},'txtHoursTotal':{},'txtNCHPercTotal_O':{},'GT_NCActual':{},'GT_TotPlan':{},'txtName':{},'txtPercTot_O':{},'O_TotActual':{},'txtPlanTotal':{},'O_TotPlan':{},'txtCHPercTotal_D':{},'Field2':{'text':'Plan','stringKey':33958},'TextBox28':{'text':'% of Plan','stringKey':33961},'TextBox29':{'FR':'Nombre total d’heures','stringKey':33963,'text':'Total Hours','ES':'Horas totales','DE':'Stunden insgesamt'},'txtNCHPercTotal_GT':{},'TextBox26':{'text':'Plan','stringKey':33958},'TextBox27':{'text':'Actual','stringKey':33959},'txtNCHPercPlan':{},'TextBox5':{'FR':'Heures facturables','stringKey':33964,'text':'Chargeable Hours','ES':'Horas de pago','DE':'Gebührenpflichtige Stunden'},'txtNCActual':{},'txtNCHPercPlan_O':{},'D_TotActual':{},'txtPercTot':{},'TextBox3':{'text':'Actual','stringKey':33959},'D_CHActual':{},'txtPercTot_GT':{},'GT_CHActual':{},'txtPercTot_D':{},'D_NCActual':{},'D_CHPlan':{},'txtNCHPercTotal':{},'S_35849':{'text':'Chargeability Summary - Hours','DE':'Chargeability Summary - Stunden','stringKey':35849,'ES':'Resumen de carga - Horas','FR':'Résumé de la chargeabilité - Heures'},'GT_NCPlan':{},'txtCHPercTotal_GT':{},'txtPlanNonChargeable':{},'txtHoursBillable':{},'GT_TotActual':{},'D_TotPlan':{},'TextBox1':{},'txtCHPercOfPlan_GT':{},'TextBox74':{},'TextBox75':{},'TextBox76':{},'TextBox77':{},'TextBox71':{'FR':'Variance','stringKey':33965,'text':'Variance','ES':'Varianza','DE':'Varianz'},'TextBox72':{},'TextBox73':{},'txtCHPercOfPlan':{},'O_NCActual':{},'O_NCPlan':{}}")
    End Sub

    ''' <summary>
    ''' Per-row ratios read the bound fields directly, so plan non-chargeable is HoursPlanAvailable
    ''' minus HoursPlanBillable. For example, billable 30, plan billable 40, total 50 and plan
    ''' available 60 give 0.75 and 0.6 for chargeable, 20/20 = 1.0 and 20/50 = 0.4 for
    ''' non-chargeable, 50/60 ≈ 0.833 for total against plan, and 40/60 ≈ 0.667 for plan chargeable
    ''' share.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        txtCHPercOfPlan.Value = k.SafeDiv(Me.Fields("HoursBillable").Value, Me.Fields("HoursPlanBillable").Value, 0.0)
        txtCHPercTotal.Value = k.SafeDiv(Me.Fields("HoursBillable").Value, Me.Fields("HoursTotal").Value, 0.0)
        txtNCHPercPlan.Value = k.SafeDiv(Me.Fields("HoursTotal").Value - Me.Fields("HoursBillable").Value, Me.Fields("HoursPlanAvailable").Value - Me.Fields("HoursPlanBillable").Value, 0.0)
        txtNCHPercTotal.Value = k.SafeDiv(Me.Fields("HoursTotal").Value - Me.Fields("HoursBillable").Value, Me.Fields("HoursTotal").Value, 0.0)
        txtPercTot.Value = k.SafeDiv(Me.Fields("HoursTotal").Value, Me.Fields("HoursPlanAvailable").Value, 0.0)
        txtPlanPerc.Value = k.SafeDiv(Me.Fields("HoursPlanBillable").Value, Me.Fields("HoursPlanAvailable").Value, 0.0)

        ' These differences come from the row's displayed controls rather than from Fields, and
        ' they run after the ratios above, so those ratios never read them.
        txtNCActual.Value = txtHoursTotal.Value - txtHoursBillable.Value
        txtPlanNonChargeable.Value = txtPlanTotal.Value - txtPlanChargeable.Value
    End Sub

    ''' <summary>
    ''' The non-chargeable values must be set before the ratios below, because two of those ratios
    ''' divide by or into D_NCActual and D_NCPlan.
    ''' </summary>
    Private Sub gfDepartment_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles gfDepartment.BeforePrint
        D_NCActual.Value = D_TotActual.Value - D_CHActual.Value
        D_NCPlan.Value = D_TotPlan.Value - D_CHPlan.Value

        ' Same six ratios as the detail row, fed from the department's footer controls, so
        ' department percentages are computed from the group's totals and are not averages of the
        ' row percentages.
        txtCHPercOfPlan_D.Value = k.SafeDiv(D_CHActual.Value, D_CHPlan.Value, 0.0)
        txtCHPercTotal_D.Value = k.SafeDiv(D_CHActual.Value, D_TotActual.Value, 0.0)
        txtNCHPercPlan_D.Value = k.SafeDiv(D_NCActual.Value, D_NCPlan.Value, 0.0)
        txtNCHPercTotal_D.Value = k.SafeDiv(D_NCActual.Value, D_TotActual.Value, 0.0)
        txtPercTot_D.Value = k.SafeDiv(D_TotActual.Value, D_TotPlan.Value, 0.0)
        txtPlanPerc_D.Value = k.SafeDiv(D_CHPlan.Value, D_TotPlan.Value, 0.0)
    End Sub

    ''' <summary>
    ''' Mirrors the department footer using the O_ controls; the subtraction again has to run before
    ''' the ratios that read O_NCActual and O_NCPlan.
    ''' </summary>
    Private Sub gfOffice_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles gfOffice.BeforePrint
        O_NCActual.Value = O_TotActual.Value - O_CHActual.Value
        O_NCPlan.Value = O_TotPlan.Value - O_CHPlan.Value

        txtCHPercOfPlan_O.Value = k.SafeDiv(O_CHActual.Value, O_CHPlan.Value, 0.0)
        txtCHPercTotal_O.Value = k.SafeDiv(O_CHActual.Value, O_TotActual.Value, 0.0)
        txtNCHPercPlan_O.Value = k.SafeDiv(O_NCActual.Value, O_NCPlan.Value, 0.0)
        txtNCHPercTotal_O.Value = k.SafeDiv(O_NCActual.Value, O_TotActual.Value, 0.0)
        txtPercTot_O.Value = k.SafeDiv(O_TotActual.Value, O_TotPlan.Value, 0.0)
        txtPlanPerc_O.Value = k.SafeDiv(O_CHPlan.Value, O_TotPlan.Value, 0.0)
    End Sub

    ''' <summary>
    ''' Grand totals follow the same order: derive non-chargeable actual and plan first, then
    ''' compute the ratios from the GT_ controls.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles ReportFooter.BeforePrint
        GT_NCActual.Value = GT_TotActual.Value - GT_CHActual.Value
        GT_NCPlan.Value = GT_TotPlan.Value - GT_CHPlan.Value

        txtCHPercOfPlan_GT.Value = k.SafeDiv(GT_CHActual.Value, GT_CHPlan.Value, 0.0)
        txtCHPercTotal_GT.Value = k.SafeDiv(GT_CHActual.Value, GT_TotActual.Value, 0.0)
        txtNCHPercPlan_GT.Value = k.SafeDiv(GT_NCActual.Value, GT_NCPlan.Value, 0.0)
        txtNCHPercTotal_GT.Value = k.SafeDiv(GT_NCActual.Value, GT_TotActual.Value, 0.0)
        txtPercTot_GT.Value = k.SafeDiv(GT_TotActual.Value, GT_TotPlan.Value, 0.0)
        txtPlanPerc_GT.Value = k.SafeDiv(GT_CHPlan.Value, GT_TotPlan.Value, 0.0)
    End Sub

#Region " ActiveReports Designer generated code "

    Private Sub rptChargeabilitySummary_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The title passed to localize carries string key 35849, the same key the S_35849 entry in
        ' the language data uses.
        setLayout(Me, localize("|35849|Chargeability Summary - Hours|"), 1, "", 1, Nothing, "")

        ' Clearing DataField along with hiding the header keeps a disabled level from grouping
        ' rows at all.
        If UseOffice Then
            ghOffice.Visible = True
            ghOffice.DataField = "OfficeKey"
            gfOffice.Visible = True

            If UseDepartment Then
                ghDepartment.Visible = True
                ghDepartment.DataField = "DepartmentKey"
                gfDepartment.Visible = True
            Else
                ghDepartment.Visible = False
                ghDepartment.DataField = ""
                gfDepartment.Visible = False
            End If
        Else
            ghOffice.Visible = False
            ghOffice.DataField = ""
            gfOffice.Visible = False
        End If

        ' This block runs whatever UseOffice is, so the department grouping always ends up set by
        ' UseDepartment alone, overriding the choice made inside the office branch.
        If UseDepartment Then
            ghDepartment.Visible = True
            ghDepartment.DataField = "DepartmentKey"
            gfDepartment.Visible = True
        Else
            ghDepartment.Visible = False
            ghDepartment.DataField = ""
            gfDepartment.Visible = False
        End If

    End Sub

#End Region

End Class
End Namespace
