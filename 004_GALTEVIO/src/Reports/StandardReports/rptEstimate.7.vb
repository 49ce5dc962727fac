' Builds the estimate report's list of expense options from six expense fields and packs the
' filled ones into shared arrays: labels, option numbers and two sales tax amounts.
' GetExpenseOptions reads Expense1 through Expense6 in order. For each non-empty one it stores the
' label, calls GetExpenseSalesTaxes with the next free slot and that expense's number, then
' advances the slot. GetExpenseSalesTaxes runs a stored procedure for that option and writes its
' two output amounts into the same slot. miNumExpenses ends up holding how many slots later code
' should read.
Imports System.Data.SqlClient

Namespace Reports.StandardReports
Partial Public Class rptEstimate
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub GetExpenseOptions()
        Dim iIndex As Integer = 0
        Dim sExpense As String
        Dim iApprovedQty As Integer

        ' An empty or null expense name is skipped, so the slot is not used and the next filled
        ' expense takes it.
        sExpense = m.OverrideNull(Me.Fields("Expense1").Value, "")
        ' A null SelectedApprovedQty counts as 1, so the first expense can be starred even when no
        ' quantity was selected.
        iApprovedQty = m.OverrideNull(Me.Fields("SelectedApprovedQty").Value, 1L)
        ' The two branches differ only in the " *" suffix. It marks the expense whose number
        ' equals the approved quantity, and only when iExternalStatus is 4. The same pattern
        ' repeats for all six expenses.
        If iApprovedQty = 1 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 1)
                miExpenseOption(iIndex) = 1
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 1)
                miExpenseOption(iIndex) = 1
                iIndex += 1
            End If
        End If
        ' Slots are packed, so numbers can shift. If Expense1 is empty and Expense2 is filled,
        ' Expense2 lands in slot 0 with miExpenseOption(0) = 2.
        sExpense = m.OverrideNull(Me.Fields("Expense2").Value, "")
        If iApprovedQty = 2 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 2)
                miExpenseOption(iIndex) = 2
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 2)
                miExpenseOption(iIndex) = 2
                iIndex += 1
            End If
        End If
        sExpense = m.OverrideNull(Me.Fields("Expense3").Value, "")
        If iApprovedQty = 3 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 3)
                miExpenseOption(iIndex) = 3
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 3)
                miExpenseOption(iIndex) = 3
                iIndex += 1
            End If
        End If
        sExpense = m.OverrideNull(Me.Fields("Expense4").Value, "")
        If iApprovedQty = 4 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 4)
                miExpenseOption(iIndex) = 4
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 4)
                miExpenseOption(iIndex) = 4
                iIndex += 1
            End If
        End If
        sExpense = m.OverrideNull(Me.Fields("Expense5").Value, "")
        If iApprovedQty = 5 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 5)
                miExpenseOption(iIndex) = 5
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 5)
                miExpenseOption(iIndex) = 5
                iIndex += 1
            End If
        End If
        sExpense = m.OverrideNull(Me.Fields("Expense6").Value, "")
        If iApprovedQty = 6 And iExternalStatus = 4 Then
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense & " *"
                GetExpenseSalesTaxes(iIndex, 6)
                miExpenseOption(iIndex) = 6
                iIndex += 1
            End If
        Else
            If (sExpense.Length > 0) Then
                msExpenseLabel(iIndex) = sExpense
                GetExpenseSalesTaxes(iIndex, 6)
                miExpenseOption(iIndex) = 6
                iIndex += 1
            End If
        End If

        ' In these modes the count is forced to zero, which hides the expense rows. The labels and
        ' tax amounts were still filled and the procedure still ran for each one.
        If miCompareToOriginal = 1 Or miEstDisplayMode = 8 Then
            iIndex = 0
        End If
        miNumExpenses = iIndex

    End Sub

    'Retrieves Expense-specific sales tax info
    Protected Sub GetExpenseSalesTaxes(ByVal iIndex As Integer,
                                       ByVal iOption As Integer)
        ' Parameters are reset first, because the same d object is reused on every call, once per
        ' filled slot.
        d.RemoveParameters(False)
        d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
        ' The option number is sent as the approved quantity, so the procedure works out taxes as
        ' if that option were the approved one.
        d.AddParameter("@ApprovedQty", CLng(iOption), 0, 0)
        d.AddParameter("@oSalesTax1Amount", SqlDbType.Money,
                       ParameterDirection.Output)
        d.AddParameter("@oSalesTax2Amount", SqlDbType.Money,
                        ParameterDirection.Output)
        d.ExecuteDataView("sptEstimateRecalcSalesTax")
        ' Both output amounts go to iIndex, the packed slot, not to the option number, so they
        ' line up with msExpenseLabel and miExpenseOption.
        mdExpenseSalesTaxAmount(iIndex) = CDbl(d.GetParameterValue("@oSalesTax1Amount"))
        mdExpenseSalesTax2Amount(iIndex) = CDbl(d.GetParameterValue("@oSalesTax2Amount"))
    End Sub

End Class
End Namespace
