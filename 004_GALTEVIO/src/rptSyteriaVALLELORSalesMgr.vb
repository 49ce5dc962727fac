''' <summary>
''' Calculates, for each detail row, for GroupFooter1 and for the report footer, the invoiced amount
''' minus expenses, a sales commission of CommPerc percent of that difference, and what remains
''' after commission. All three handlers share CommPerc and the utilities instance u.
''' </summary>
Public Class rptSyteriaVALLELORSalesMgr
    ''' <summary>
    ''' Read as a whole percent and divided by 100 in every handler. Set it before the report
    ''' formats, because if left at 0 every commission comes out as 0.
    ''' </summary>
    Public CommPerc As Double
    Dim u As New GALTEVIO.Framework.Utilities

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Example: billed 1000 minus charges 400 gives VALLELOR 600. With CommPerc 10 that is
        ' commission 60 and 540 after commission.
        txtVALLELOR.Value = u.OverrideNull(txtAmtInvoiced.Value, 0, 2) - u.OverrideNull(txtExpenses.Value, 0, 2)
        txtSalesComm.Value = txtVALLELOR.Value * (CommPerc / 100)
        txtAfterCommVALLELOR.Value = txtVALLELOR.Value - txtSalesComm.Value
    End Sub
    ''' <summary>
    ''' Commission is recomputed from the grand totals rather than summed from the row commissions.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.BeforePrint
        txtAGIgt.Value = u.OverrideNull(txtAmtInvoicedgt.Value, 0, 2) - u.OverrideNull(txtExpensesgt.Value, 0, 2)
        txtSalesCommgt.Value = txtAGIgt.Value * (CommPerc / 100)
        txtAfterCommAGIgt.Value = txtAGIgt.Value - txtSalesCommgt.Value
    End Sub

    ''' <summary>
    ''' This is the same calculation, run on the group-level totals just before the group footer
    ''' prints.
    ''' </summary>
    Private Sub GroupFooter1_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.BeforePrint
        txtAGIgf1.Value = u.OverrideNull(txtAmtInvoicedgf1.Value, 0, 2) - u.OverrideNull(txtExpensesgf1.Value, 0, 2)
        txtSalesCommgf1.Value = txtAGIgf1.Value * (CommPerc / 100)
        txtAfterCommAGIgf1.Value = txtAGIgf1.Value - txtSalesCommgf1.Value

    End Sub
End Class
