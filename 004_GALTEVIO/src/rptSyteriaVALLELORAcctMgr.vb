' Builds an ActiveReports section report that works out a net amount (invoiced minus expenses), a
' sales commission at CommPerc percent of that net, and what remains after commission. It does
' this for each detail row, each group footer and the report footer, and each section uses only
' its own text boxes. CommPerc must be set before the report runs.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Public Class rptSyteriaVALLELORAcctMgr

    ''' <summary>
    ''' This is read in every section's event; if never set it stays 0, so each commission is 0 and
    ''' each after-commission figure equals its net.
    ''' </summary>
    Public CommPerc As Double
    Dim u As New GALTEVIO.Framework.Utilities

    Private Sub rptSyteriaVALLELORAcctMgr_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart


    End Sub
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        ' Invoiced 1,200 with expenses 200 gives 1,000.
        txtVALLELOR.Value = u.OverrideNull(txtAmtInvoiced.Value, 0, 2) - u.OverrideNull(txtExpenses.Value, 0, 2)
        ' CommPerc is a whole percent, so VALLELOR 1,000 with CommPerc 10 gives a commission of 100,
        ' leaving 900.
        txtSalesComm.Value = txtVALLELOR.Value * (CommPerc / 100)
        txtAfterCommVALLELOR.Value = txtVALLELOR.Value - txtSalesComm.Value

    End Sub
    Private Sub ReportFooter_BeforePrint(sender As Object, e As EventArgs) Handles ReportFooter.BeforePrint

        ' Grand figures come from the footer's own invoiced and expenses boxes, not from the
        ' detail rows' results.
        txtAGIgt.Value = u.OverrideNull(txtAmtInvoicedgt.Value, 0, 2) - u.OverrideNull(txtExpensesgt.Value, 0, 2)
        txtSalesCommgt.Value = txtAGIgt.Value * (CommPerc / 100)
        txtAfterCommAGIgt.Value = txtAGIgt.Value - txtSalesCommgt.Value

    End Sub

    Private Sub GroupFooter1_BeforePrint(sender As Object, e As EventArgs) Handles GroupFooter1.BeforePrint

        ' Per-group figures follow the detail-row formula, using the group footer's boxes.
        txtAGIgf1.Value = u.OverrideNull(txtAmtInvoicedgf1.Value, 0, 2) - u.OverrideNull(txtExpensesgf1.Value, 0, 2)
        txtSalesCommgf1.Value = txtAGIgf1.Value * (CommPerc / 100)
        txtAfterCommAGIgf1.Value = txtAGIgf1.Value - txtSalesCommgf1.Value

    End Sub
End Class
