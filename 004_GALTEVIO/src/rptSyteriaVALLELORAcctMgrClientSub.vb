' Works out, for each detail row and again for the report footer's totals, the invoiced amount
' minus PO and misc expenses, a sales commission at CommPerc percent of that, and what remains
' after commission. CommPerc must be set before the report runs, because both handlers read it.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Framework

Public Class rptSyteriaVALLELORAcctMgrClientSub
    ''' <summary>
    ''' Whole percentage, divided by 100 when used; if left at 0, every commission is 0 and the
    ''' after-commission figure equals the difference.
    ''' </summary>
    Public CommPerc As Double
    Dim u As New Utilities
    Public GroupBy As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub rptSyteriaVALLELORAcctMgrClientSub_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

    End Sub
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        txtVALLELOR.Value = u.OverrideNull(txtAmtInvoiced.Value, 0, 2) - u.OverrideNull(txtPOExpense.Value, 0, 2) - u.OverrideNull(txtMiscExp.Value, 0, 2)
        ' Billed 1000, PO 300, misc 200: VALLELOR 500; at 10%, commission 50, leaving 450.
        txtSalesComm.Value = txtVALLELOR.Value * (CommPerc / 100)
        txtAfterCommVALLELOR.Value = txtVALLELOR.Value - txtSalesComm.Value
    End Sub


    Private Sub ReportFooter_BeforePrint(sender As Object, e As EventArgs) Handles ReportFooter.BeforePrint
        ' The footer repeats the row formula on the grand-total fields instead of adding up the
        ' row commissions.
        txtAGIgt.Value = u.OverrideNull(txtAmtInvoicedgt.Value, 0, 2) - u.OverrideNull(txtPOExpensegt.Value, 0, 2) - u.OverrideNull(txtMiscExpgt.Value, 0, 2)
        txtSalesCommgt.Value = txtAGIgt.Value * (CommPerc / 100)
        txtAfterCommAGIgt.Value = txtAGIgt.Value - txtSalesCommgt.Value
    End Sub
End Class
