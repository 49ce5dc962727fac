' Formats a project cost detail report from a DataView of transactions. ReportStart picks the
' grouping column and sort order from sGroupBy. Detail_Format fills each row and adds its amounts
' to running totals, which ReportFooter_Format copies into public fields. For grouped runs,
' GroupHeader1_Format looks up the group's estimate in dvBudget, sums actuals over dvTransAll, and
' writes estimate and remaining amounts into the group's data rows. It also sets mbShow, which
' GroupFooter1_Format reads, so a group's header must format before its footer; callers set the
' public inputs before the report runs.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class rptProjectCostDetail
    Inherits ActiveReportBase
    ''' <summary>
    ''' Grouping key set by the caller. "Type", "TaskID", "Invoice", "Item", "Title" and
    ''' "SegmentName" choose a group column; an empty or any other value gives an ungrouped report
    ''' sorted by date.
    ''' </summary>
    Public sGroupBy As String
    ''' <summary>
    ''' Estimate rows looked up in each group header. Its RowFilter is overwritten on every lookup,
    ''' and when it is Nothing the group budget lines are hidden.
    ''' </summary>
    Public dvBudget As DataView
    ''' <summary>
    ''' Running sums built in Detail_Format across the whole report; mcUnbilled counts only unbilled
    ''' or unapproved rows.
    ''' </summary>
    Dim mcUnbilled As Double
    Dim mdQuantity As Double
    Dim mcNet As Double
    Dim mcGross As Double
    Dim mcAmountBilled As Double = 0.0
    ''' <summary>
    ''' Copies of the running sums that ReportFooter_Format publishes and then sets back to zero.
    ''' </summary>
    Dim rtQuantity As Double = 0.0
    Dim rtNet As Double = 0.0
    Dim rtGross As Double = 0.0
    Dim rtAmountBilled As Double = 0.0
    ''' <summary>
    ''' Selects how the group Net estimate is built: 0, 1, or any other value, as traced in
    ''' GroupHeader1_Format.
    ''' </summary>
    Public iViewCostRate As Integer


    Public notToWrapDetail As Boolean
    ''' <summary>
    ''' Report-wide totals filled in ReportFooter_Format; they hold values only after the footer has
    ''' formatted.
    ''' </summary>
    Public mdTotalQuantity As Double
    Public mdTotalCost As Double
    Public mdTotalBillableCost As Double
    Public mdTotalAmountBilled As Double
    Public mdTotalUnbilledAmount As Double
    Public customizationSelnorex As Boolean

    Public customizationSideways As Boolean
    Public customizationSpark44 As Boolean
    Public useBillingTitles As Boolean


    ''' <summary>
    ''' Set by each group header and read by the matching group footer to show or hide the estimate
    ''' and remaining lines.
    ''' </summary>
    Private mbShow As Boolean

    ''' <summary>
    ''' Current group's estimate, reset to zero at each group header before the lookup.
    ''' </summary>
    Dim mdEstimateQuantity As Double
    Dim mdEstimateNet As Double
    Dim mdEstimateGross As Double
    ''' <summary>
    ''' Actuals for the current group summed over dvTransAll, which can hold more rows than the
    ''' report's own DataSource.
    ''' </summary>
    Dim mdQuantityAll As Double
    Dim mcNetAll As Double
    Dim mcGrossAll As Double
    Public dvTransAll As DataView

    Public Sub New()
        InitializeComponent()
        ' Registers localized captions per control; entries with only empty braces carry no
        ' translations.
        loadLanguage("{'txtTransactionDate':{},'txtGroupNet':{},'lblGroupBudget':{'FR':'Montants d’estimation :','stringKey':34540,'text':'Estimate Amounts:','ES':'Cantidades estimadas:','DE':'Geschätzte Beträge:'},'txtTranStatus':{},'txtTask':{'FR':'Tâche','stringKey':34541,'text':'task','ES':'Tarea','DE':'Aufgabe'},'Field53':{'FR':'Montant non facturé :','stringKey':34542,'text':'Unbilled Amount:','ES':'Importe no facturado:','DE':'Nicht abgerechneter Betrag:'},'lblGroupRemaining':{'FR':'Restant:','stringKey':34543,'text':'Remaining:','ES':'Restante:','DE':'verbleibend:'},'txtRemaining':{},'txtReportNet':{},'txtPlanStart':{},'txtGroupHeader':{},'txtGroupRemainingG':{},'TotalCost2':{},'txtUniqueAutoNbr':{},'txtActualNet':{},'txtGroupBudgetQ':{},'txtGroupBudgetN':{},'txtGroupBudgetG':{},'txtPerc':{},'txtActHours':{},'txtTotalGross':{},'TotalCost1':{},'txtGroupRemainingQ':{},'txtComments':{},'txtGroupRemainingN':{},'Description1':{},'Field48':{},'txtStatus':{},'txtTotalBilled':{},'Field51':{},'Field50':{}}")
    End Sub

    Private Sub rptProjectCostDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Dim dv As DataView
        setLayout(Me)

        ' The sort is set on the same DataView the report reads, so rows of one group arrive
        ' together and the group header breaks once per value.
        dv = Me.DataSource

        If Len(sGroupBy) = 0 Then
            Me.GroupHeader1.Visible = False
            Me.GroupFooter1.Visible = False
        Else
            Me.GroupHeader1.Visible = True
            Me.GroupFooter1.Visible = True
            Select Case sGroupBy
                Case "Type"
                    Me.GroupHeader1.DataField = "Type"
                    dv.Sort = "Type, TransactionDate, TranKey"
                    Me.txtGroupHeader.DataField = "Type"
                ' Groups break on the key column but show the readable name in the header text.
                Case "TaskID"
                    Me.GroupHeader1.DataField = "TaskID"
                    dv.Sort = "TaskID, TransactionDate"
                    Me.txtGroupHeader.DataField = "TaskName"
                Case "Invoice"
                    Me.GroupHeader1.DataField = "BillingInvoiceNumber"
                    dv.Sort = "BillingInvoiceNumber, TransactionDate"
                    Me.txtGroupHeader.DataField = "BillingInvoiceNumber"
                Case "Item"
                    Me.GroupHeader1.DataField = "ItemIDType"
                    dv.Sort = "ItemIDType, TransactionDate"
                    Me.txtGroupHeader.DataField = "ItemName"
                Case "Title"
                    Me.GroupHeader1.DataField = "TitleID"
                    dv.Sort = "TitleID, TransactionDate"
                    Me.txtGroupHeader.DataField = "TitleName"
                Case "SegmentName"
                    Me.GroupHeader1.DataField = "SegmentName"
                    dv.Sort = "SegmentName, TransactionDate"
                    Me.txtGroupHeader.DataField = "SegmentName"
                ' Unknown values fall back to an ungrouped, date-ordered listing.
                Case Else
                    Me.GroupHeader1.Visible = False
                    Me.GroupFooter1.Visible = False
                    dv.Sort = "TransactionDate"
            End Select
        End If
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim bUnbilled As Boolean = False

        ' Both sides are lowered, so 'UNBILLED' or 'unapproved' in any letter case count toward
        ' the unbilled total.
        If m.OverrideNull(Fields("BillingStatus").Value, "").ToLower = "UnBilled".ToLower Then
            bUnbilled = True
        End If
        If m.OverrideNull(Fields("BillingStatus").Value, "").ToLower = "Unapproved".ToLower Then
            bUnbilled = True
        End If

        If bUnbilled Then
            mcUnbilled = mcUnbilled + m.OverrideNull(Fields("BillableCost").Value, 0.0, 2)
        End If

        ' Each detail row adds to the totals; the rt copies mirror them so the footer can publish
        ' and reset them.
        mdQuantity = Me.mdQuantity + m.OverrideNull(Fields("Quantity").Value, 0.0, 3)
        rtQuantity = mdQuantity
        mcNet = Me.mcNet + m.OverrideNull(Fields("TotalCost").Value, 0.0, 2)
        rtNet = mcNet
        mcGross = Me.mcGross + m.OverrideNull(Fields("BillableCost").Value, 0.0, 2)
        rtGross = mcGross
        mcAmountBilled = Me.mcAmountBilled + m.OverrideNull(Fields("AmountBilled").Value, 0.0, 2)
        rtAmountBilled = mcAmountBilled
        Dim sTypeName As String = UCase(m.OverrideNull(Fields("TypeName").Value, ""))
        Dim sType As String = UCase(m.OverrideNull(Fields("Type").Value, ""))
        txtStatus.Text = sType

        txtUniqueAutoNbr.Text = ""
        ' Customization flags are checked in order and only the first one set applies; Sideways
        ' hides six columns instead of filling the number.
        If customizationSelnorex Then
            If sType = "VOUCHER" Then
                txtUniqueAutoNbr.Text = m.OverrideNull(Fields("VoucherID").Value, "")
            End If

        ElseIf customizationSideways Then
            txtUniqueAutoNbr.Visible = False
            txtActualNet.Visible = False
            txtPerc.Visible = False
            txtTranStatus.Visible = False
            txtReportNet.Visible = False
            txtTotalBilled.Visible = False

        ElseIf useBillingTitles Then
            txtUniqueAutoNbr.Alignment = TextAlignment.Left
            ' With billing titles and Item grouping, only LABOR rows show 'TitleID - TitleName';
            ' other rows keep the empty text.
            If sGroupBy = "Item" Then
                If sType = "LABOR" Then
                    txtUniqueAutoNbr.Text = m.OverrideNull(Fields("TitleID").Value, "") & " - " & m.OverrideNull(Fields("TitleName").Value, "")
                End If
            Else
                txtUniqueAutoNbr.Text = m.OverrideNull(Fields("ItemID").Value, "")
            End If

        Else
            txtUniqueAutoNbr.Alignment = TextAlignment.Left
            txtUniqueAutoNbr.Text = m.OverrideNull(Fields("ItemID").Value, "")
        End If

        ' Unlike the checks above, this compares the status without lowering it, so the billed
        ' amount appears only for the value 'Billed' as written.
        If Fields("BillingStatus").Value = "Billed" Then
            txtPerc.Value = Fields("AmountBilled").Value.ToString
        Else
            txtPerc.Value = String.Empty
        End If

        Dim sTransDate As String
        ' Insertion and broadcast orders take their date from TransactionDate2; every other type
        ' uses TransactionDate.
        Select Case sTypeName
            Case "INSERTION ORDER"
                sTransDate = m.OverrideNull(Fields("TransactionDate2").Value, "")
            Case "BROADCAST ORDER"
                sTransDate = m.OverrideNull(Fields("TransactionDate2").Value, "")
            Case Else
                sTransDate = m.OverrideNull(Fields("TransactionDate").Value, "")
        End Select

        ' Keeps each detail on one line: wrapping is turned off and line breaks in the comments
        ' become two spaces.
        If notToWrapDetail Then
            txtStatus.WrapMode = WrapMode.NoWrap
            txtTransactionDate.WrapMode = WrapMode.NoWrap
            txtComments.WrapMode = WrapMode.NoWrap

            Me.txtComments.Value = Me.txtComments.Value.ToString.Replace(vbCrLf, "  ")
        End If

        sTransDate = m.FormatDate(sTransDate, Me.culture, 0)
        Me.txtTransactionDate.Text = sTransDate

    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' The unbilled total passes through the footer text box, and mdTotalUnbilledAmount is read
        ' back from it.
        Me.txtRemaining.Value = Me.mcUnbilled

        mdTotalQuantity = rtQuantity
        mdTotalCost = rtNet
        mdTotalBillableCost = rtGross
        mdTotalAmountBilled = rtAmountBilled
        mdTotalUnbilledAmount = CDbl(Me.txtRemaining.Value)

        ' Only the rt copies are reset here; the mc sums keep their values.
        rtQuantity = 0.0
        rtNet = 0.0
        rtGross = 0.0
        rtAmountBilled = 0.0
    End Sub

    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
        ' mbShow comes from this group's header. It is false when there is no budget view, the
        ' type has no estimate, or the lookup failed.
        Me.lblGroupBudget.Visible = mbShow
        Me.txtGroupBudgetQ.Visible = mbShow
        Me.txtGroupBudgetN.Visible = mbShow
        Me.txtGroupBudgetG.Visible = mbShow

        Me.lblGroupRemaining.Visible = mbShow
        Me.txtGroupRemainingQ.Visible = mbShow
        Me.txtGroupRemainingN.Visible = mbShow
        Me.txtGroupRemainingG.Visible = mbShow

        If notToWrapDetail Then
            Me.lblGroupBudget.WrapMode = WrapMode.NoWrap
        End If
    End Sub

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

        Dim sType As String
        Dim lItemKey As Long
        Dim lTaskKey As Long
        Dim drv As DataRowView

        ' Estimates start at zero and mbShow at true, so a group with no matching budget row shows
        ' zeros rather than the previous group's values.
        mdEstimateQuantity = 0.0
        mdEstimateNet = 0.0
        mdEstimateGross = 0.0
        mbShow = True

        Try
            If Not IsNothing(dvBudget) Then
                ' Item groups look up the budget by entity: LABOR rows by service key, MISCCOST,
                ' VOUCHER and ORDER rows by item key. Only the first matching row is used.
                If sGroupBy = "Item" Then
                    Select Case Me.Fields("Type").Value
                        Case "LABOR"
                            dvBudget.RowFilter = "Entity = 'tService' and EntityKey = " & m.OverrideNull(Fields("ItemKey").Value, 0L)
                            If dvBudget.Count > 0 Then
                                mdEstimateQuantity = dvBudget(0)("Qty") + dvBudget(0)("COQty")

                                ' For labor, mode 0 shows no Net estimate, 1 uses Net plus CONet,
                                ' and any other value uses Gross plus COGross, so Net then equals
                                ' Gross.
                                Select Case iViewCostRate
                                    Case 0
                                        mdEstimateNet = 0.0
                                    Case 1
                                        mdEstimateNet = dvBudget(0)("Net") + dvBudget(0)("CONet")
                                    Case Else
                                        mdEstimateNet = dvBudget(0)("Gross") + dvBudget(0)("COGross")
                                End Select
                                mdEstimateGross = dvBudget(0)("Gross") + dvBudget(0)("COGross")
                            End If
                        Case "MISCCOST", "VOUCHER", "ORDER"
                            dvBudget.RowFilter = "Entity = 'tItem' and EntityKey = " & m.OverrideNull(Fields("ItemKey").Value, 0L)
                            If dvBudget.Count > 0 Then
                                mdEstimateQuantity = dvBudget(0)("Qty") + dvBudget(0)("COQty")
                                mdEstimateNet = dvBudget(0)("Net") + dvBudget(0)("CONet")
                                mdEstimateGross = dvBudget(0)("Gross") + dvBudget(0)("COGross")
                            End If
                        Case Else
                            mbShow = False
                    End Select
                End If
                ' Title groups estimate only LABOR rows, matched on TitleKey.
                If sGroupBy = "Title" Then
                    Select Case Me.Fields("Type").Value
                        Case "LABOR"
                            dvBudget.RowFilter = "TitleKey = " & m.OverrideNull(Fields("TitleKey").Value, 0L)
                            If dvBudget.Count > 0 Then
                                mdEstimateQuantity = dvBudget(0)("Qty") + dvBudget(0)("COQty")
                                Select Case iViewCostRate
                                    Case 0
                                        mdEstimateNet = 0.0
                                    Case 1
                                        mdEstimateNet = dvBudget(0)("Net") + dvBudget(0)("CONet")
                                    Case Else
                                        mdEstimateNet = dvBudget(0)("Gross") + dvBudget(0)("COGross")
                                End Select
                                mdEstimateGross = dvBudget(0)("Gross") + dvBudget(0)("COGross")
                            End If
                        Case Else
                            mbShow = False
                    End Select
                End If
                ' Task groups read hour and money columns. With iViewCostRate 1, BudgetLabor 1000,
                ' ApprovedCOBudgetLabor 200, BudgetExpenses 300 and ApprovedCOBudgetExp 0, Net is
                ' 1500. Mode 0 uses expenses only. Gross always sums EstLabor, ApprovedCOLabor,
                ' EstExpenses and ApprovedCOExpense.
                If sGroupBy = "TaskID" Then
                    dvBudget.RowFilter = "TaskKey = " & m.OverrideNull(Fields("TaskKey").Value, 0L)
                    If dvBudget.Count > 0 Then
                        mdEstimateQuantity = m.OverrideNull(dvBudget(0)("EstHours"), 0.0, 3) + m.OverrideNull(dvBudget(0)("ApprovedCOHours"), 0.0, 3)
                        Select Case iViewCostRate
                            Case 0
                                mdEstimateNet = m.OverrideNull(dvBudget(0)("BudgetExpenses"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOBudgetExp"), 0.0, 2)
                            Case 1
                                mdEstimateNet = m.OverrideNull(dvBudget(0)("BudgetLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOBudgetLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("BudgetExpenses"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOBudgetExp"), 0.0, 2)
                            Case Else
                                mdEstimateNet = m.OverrideNull(dvBudget(0)("EstLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("BudgetExpenses"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOBudgetExp"), 0.0, 2)
                        End Select
                        mdEstimateGross = m.OverrideNull(dvBudget(0)("EstLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOLabor"), 0.0, 2) + m.OverrideNull(dvBudget(0)("EstExpenses"), 0.0, 2) + m.OverrideNull(dvBudget(0)("ApprovedCOExpense"), 0.0, 2)
                    End If
                End If
            Else
                mbShow = False
            End If
        Catch ex As Exception
            ' A failure during the lookup, such as a missing column or a null in one of the
            ' unwrapped sums, hides the group's estimate lines instead of stopping the report.
            mbShow = False
        End Try

        mdQuantityAll = 0.0
        mcNetAll = 0.0
        mcGrossAll = 0.0
        sType = m.OverrideBlank(Fields("Type").Value, "")
        lItemKey = m.OverrideNull(Fields("ItemKey").Value, 0L)
        lTaskKey = m.OverrideNull(Fields("TaskKey").Value, 0L)

        ' Actuals come from dvTransAll rather than the report rows. Item groups match on Type and
        ' ItemKey; every other grouping matches on TaskKey.
        If Not IsNothing(dvTransAll) Then
            If sGroupBy = "Item" Then
                dvTransAll.RowFilter = "Type = '" & sType & "' and ItemKey = " & lItemKey
            Else
                dvTransAll.RowFilter = "TaskKey = " & lTaskKey
            End If

            For Each drv In dvTransAll
                mdQuantityAll = mdQuantityAll + m.OverrideNull(drv("Quantity"), 0.0, 3)
                mcNetAll = mcNetAll + m.OverrideNull(drv("TotalCost"), 0.0, 2)
                mcGrossAll = mcGrossAll + m.OverrideNull(drv("BillableCost"), 0.0, 2)
            Next
        End If

        Dim dv As DataView
        dv = Me.DataSource

        ' Estimates and remainders are stored in each matching DataSource row so the group footer
        ' fields can bind to them. For example, an estimate of 40 hours against 32.5 hours in
        ' dvTransAll gives GroupRemainingQ 7.5.
        If Not IsNothing(dv) Then
            If sGroupBy = "Item" Then
                dv.RowFilter = "Type = '" & sType & "' and ItemKey = " & lItemKey
            Else
                dv.RowFilter = "TaskKey = " & lTaskKey
            End If

            For Each drv In dv
                drv("GroupBudgetQ") = mdEstimateQuantity
                drv("GroupBudgetN") = mdEstimateNet
                drv("GroupBudgetG") = mdEstimateGross

                drv("GroupRemainingQ") = mdEstimateQuantity - mdQuantityAll
                drv("GroupRemainingN") = mdEstimateNet - mcNetAll
                drv("GroupRemainingG") = mdEstimateGross - mcGrossAll
            Next
            ' Clearing the filter restores the full view, so later rows are not hidden by this
            ' group's filter.
            dv.RowFilter = Nothing
        End If

    End Sub

End Class
End Namespace
