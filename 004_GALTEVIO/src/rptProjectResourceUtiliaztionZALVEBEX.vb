''' <summary>
''' A report that can group rows by one field and shows hours for each activity as a share of basis
''' hours. ReportStart runs first. It binds the chosen grouping field to the group header, the row
''' text and the subtotal label, or hides the group footer when no field is given. Each time a group
''' footer or the report footer is formatted, its percentage boxes are filled in from the hour
''' totals those boxes hold at that point, always dividing by the matching basis hours.
''' </summary>
Public Class rptProjectResourceUtiliaztionZALVEBEX

    Public Sub New()
        InitializeComponent()
        ' The JSON text maps each text box name to a stringKey, a default caption and, for some
        ' boxes, French, Spanish and German captions. The ST boxes for subtotals and the GT boxes
        ' for grand totals reuse the same stringKey as their row-level boxes.
        loadLanguage("{'txtBillableHoursGT':{'FR':'BillableHours BillableHours BillableHours Billable','stringKey':34601,'text':'BillableHours','ES':'BillableHours','DE':'BillableHours'},'txtGAHoursST':{'FR':'GAHours (EN anglais)','stringKey':34600,'text':'GAHours','ES':'GAHours','DE':'GAHours'},'txtBasisHoursGT':{'FR':'BaseHours','stringKey':34603,'text':'BasisHours','ES':'BasisHours','DE':'BasisHours'},'txtInternalHoursGT':{'FR':'Heures internes','stringKey':34604,'text':'InternalHours','ES':'InternalHours','DE':'InternalHours'},'txtTrainingPctGT':{'FR':'TrainingPct (trainingPct)','stringKey':34605,'text':'TrainingPct','ES':'TrainingPct','DE':'TrainingPct'},'txtGAPct':{'stringKey':34602,'DE':'GAPct','ES':'GAPct','text':'GAPct','FR':'GAPct (GAPct)'},'txtBillablePct':{'FR':'BillablePct BillablePct','stringKey':34606,'text':'BillablePct','ES':'BillablePct','DE':'BillablePct'},'txtBasisHours':{'stringKey':34603,'text':'BasisHours'},'txtBillableHoursST':{'stringKey':34601,'text':'BillableHours'},'txtResource':{'FR':'Ressource','stringKey':34615,'text':'Resource','ES':'Recursos','DE':'Ressource'},'txtBillableHours':{'stringKey':34601,'text':'BillableHours'},'txtTrainingHours':{'FR':'FormationHours','stringKey':34608,'text':'TrainingHours','ES':'TrainingHours','DE':'TrainingHours'},'txtInternalHoursST':{'stringKey':34604,'text':'InternalHours'},'txtBillablePctST':{'stringKey':34606,'text':'BillablePct'},'txtPitchPct':{'FR':'PitchPct (PitchPct)','stringKey':34609,'text':'PitchPct','ES':'PitchPct','DE':'PitchPct'},'txtPitchHours':{'FR':'PitchHours (PitchHours)','stringKey':34610,'text':'PitchHours','ES':'PitchHours','DE':'PitchHours'},'txtPitchHoursGT':{'stringKey':34610,'text':'PitchHours'},'txtTotalHoursGT':{'FR':'TotalHours TotalHours TotalHours TotalHo','stringKey':34611,'text':'TotalHours','ES':'TotalHours','DE':'TotalHours'},'txtTrainingPct':{'stringKey':34605,'text':'TrainingPct'},'txtInternalPct':{'stringKey':34612,'DE':'InternalPct','ES':'InternalPct','text':'InternalPct','FR':'InternalPct (en)'},'txtTotalPctST':{'FR':'TotalPct TotalPct','stringKey':34613,'text':'TotalPct','ES':'TotalPct','DE':'TotalPct'},'txtGAHours':{'stringKey':34600,'text':'GAHours'},'txtInternalPctST':{'FR':'InternalPct (en)','stringKey':34612,'text':'InternalPct','ES':'InternalPct','DE':'InternalPct'},'txtTrainingHoursGT':{'stringKey':34608,'text':'TrainingHours'},'txtBillablePctGT':{'stringKey':34606,'text':'BillablePct'},'txtGAPctST':{'stringKey':34602,'text':'GAPct'},'txtTrainingHoursST':{'stringKey':34608,'text':'TrainingHours'},'txtInternalHours':{'stringKey':34604,'text':'InternalHours'},'txtTotalHoursST':{'stringKey':34611,'text':'TotalHours'},'txtGroupingField':{'FR':'ResourceTitle (en)','stringKey':34614,'text':'ResourceTitle','ES':'ResourceTitle','DE':'ResourceTitle'},'txtPitchHoursST':{'stringKey':34610,'text':'PitchHours'},'txtGAPctGT':{'FR':'GAPct (GAPct)','stringKey':34602,'text':'GAPct','ES':'GAPct','DE':'GAPct'},'txtBasisHoursST':{'stringKey':34603,'text':'BasisHours'},'txtPitchPctST':{'stringKey':34609,'text':'PitchPct'},'txtTotalPct':{'stringKey':34613,'text':'TotalPct'},'txtTrainingPctST':{'stringKey':34605,'text':'TrainingPct'},'txtPitchPctGT':{'stringKey':34609,'text':'PitchPct'},'txtSubtotalLabel':{'FR':'Sous-sous-label','stringKey':34607,'text':'SubtotalLabel','ES':'SubtotalLabel','DE':'SubtotalLabel'},'txtTotalPctGT':{'stringKey':34613,'text':'TotalPct'},'txtGAHoursGT':{'stringKey':34600,'text':'GAHours'},'txtInternalPctGT':{'stringKey':34612,'text':'InternalPct'}}")
    End Sub

    ''' <summary>
    ''' Grouping must be set up here, before any rows are bound, because the group header's
    ''' DataField decides where the report breaks into groups.
    ''' </summary>
    Private Sub rptProjectResourceUtiliaztionZALVEBEX_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        If GroupingField.Length > 0 Then
            ' Only these four field names get a localized column label. Any other non-empty name
            ' leaves lblGroupingField unchanged, but the name is still used for the bindings
            ' below.
            Select Case GroupingField
                Case "Title"
                    lblGroupingField.Text = localize("|0|Resource Title|")
                Case "OfficeName"
                    lblGroupingField.Text = localize("|0|Office|")
                Case "DepartmentName"
                    lblGroupingField.Text = localize("|0|Department|")
                Case "GLCompanyName"
                    lblGroupingField.Text = localize("|0|Company|")
            End Select
            ' The group break, the text shown on each row and the subtotal caption all use the
            ' same field, so each subtotal line is labelled with the value of its own group.
            txtGroupingField.DataField = GroupingField
            GroupHeader1.DataField = GroupingField
            txtSubtotalLabel.DataField = GroupingField
        Else
            ' The footer is set to zero height as well as hidden, so no empty band is left where
            ' subtotals would have been.
            GroupFooter1.Height = 0
            GroupFooter1.Visible = False
        End If


        ' This runs after the grouping branch, so the title and layout apply whether or not the
        ' report is grouped.
        setLayout(Me, localize("|0|Project Resource Utilization|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
        ' The bound group value gets the localized suffix added to it, so a group named "Sales" is
        ' captioned as that value followed by " Subtotal".
        txtSubtotalLabel.Text = txtSubtotalLabel.Text & localize("|0| Subtotal|")

        ' Each percentage is a fraction of basis hours. For example, 30 billable hours out of 40
        ' basis hours gives 0.75. A basis of zero or less sets every share to 0 instead of
        ' dividing.
        If txtBasisHoursST.Value > 0 Then
            txtBillablePctST.Value = txtBillableHoursST.Value / txtBasisHoursST.Value
            txtPitchPctST.Value = txtPitchHoursST.Value / txtBasisHoursST.Value
            txtInternalPctST.Value = txtInternalHoursST.Value / txtBasisHoursST.Value
            txtGAPctST.Value = txtGAHoursST.Value / txtBasisHoursST.Value
            txtTrainingPctST.Value = txtTrainingHoursST.Value / txtBasisHoursST.Value
            ' Total hours are divided by basis hours too, so this value can go above 1. For
            ' example, 44 total hours over 40 basis hours gives 1.1.
            txtTotalPctST.Value = txtTotalHoursST.Value / txtBasisHoursST.Value
        Else
            txtBillablePctST.Value = 0
            txtPitchPctST.Value = 0
            txtInternalPctST.Value = 0
            txtGAPctST.Value = 0
            txtTrainingPctST.Value = 0
            txtTotalPctST.Value = 0
        End If

    End Sub

    ''' <summary>
    ''' The grand totals use the same formulas as GroupFooter1_Format, but with the report-wide GT
    ''' boxes, and they are computed even when grouping is turned off.
    ''' </summary>
    Private Sub ReportFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter1.Format

        'get grand total %
        If txtBasisHoursGT.Value > 0 Then
            txtBillablePctGT.Value = txtBillableHoursGT.Value / txtBasisHoursGT.Value
            txtPitchPctGT.Value = txtPitchHoursGT.Value / txtBasisHoursGT.Value
            txtInternalPctGT.Value = txtInternalHoursGT.Value / txtBasisHoursGT.Value
            txtGAPctGT.Value = txtGAHoursGT.Value / txtBasisHoursGT.Value
            txtTrainingPctGT.Value = txtTrainingHoursGT.Value / txtBasisHoursGT.Value
            txtTotalPctGT.Value = txtTotalHoursGT.Value / txtBasisHoursGT.Value
        Else
            ' When the report has no positive basis hours, every grand total share shows 0 rather
            ' than an error.
            txtBillablePctGT.Value = 0
            txtPitchPctGT.Value = 0
            txtInternalPctGT.Value = 0
            txtGAPctGT.Value = 0
            txtTrainingPctGT.Value = 0
            txtTotalPctGT.Value = 0
        End If
    End Sub

End Class
