''' <summary>
''' Works out VALLELOR (invoiced minus PO expense minus misc expense), sales commission and the
''' amount after commission at three levels: each detail row, each group footer and the report
''' footer, each from that level's own fields. Callers set GroupBy, CommPerc and dvSub before the
''' report runs. ReportStart and GroupHeader1 use GroupBy to switch labels between client and
''' account manager. The report footer attaches a sub-report bound to dvSub with the same CommPerc.
''' </summary>
Public Class rptSyteriaVALLELORAcctMgrClient
     Public CommPerc As Double
    Public GroupBy As String
    Public dvSub As DataView
    Dim u As New GALTEVIO.Framework.Utilities

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub rptSyteriaVALLELORAcctMgrClient_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' When grouping by client, the detail column and its label switch to the account manager.
        ' Any other GroupBy value leaves the column as laid out.
        If GroupBy = "Client" Then
            txtClientName.DataField = "AccountManager"
            lblClient.Text = "Account Manager"
        End If
    End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' Null amounts count as zero, so a row with no PO or misc cost still gets an VALLELOR.
        txtVALLELOR.Value = u.OverrideNull(txtAmtInvoiced.Value, 0.0, 2) - u.OverrideNull(txtPOExpense.Value, 0.0, 2) - u.OverrideNull(txtMiscExp.Value, 0.0, 2)
        ' CommPerc is a whole percent: VALLELOR 1,000 at CommPerc 10 gives commission 100 and 900 after
        ' commission.
        txtSalesComm.Value = txtVALLELOR.Value * (CommPerc / 100)
        txtAfterCommVALLELOR.Value = txtVALLELOR.Value - txtSalesComm.Value

    End Sub

    Private Sub ReportFooter_BeforePrint(sender As Object, e As EventArgs) Handles ReportFooter.BeforePrint
        ' Grand totals use the row formula on the summed footer fields, and null sums count as
        ' zero.
        txtAGIgt.Value = u.OverrideNull(txtAmtInvoicedgt.Value, 0.0, 2) - u.OverrideNull(txtPOExpensegt.Value, 0.0, 2) - u.OverrideNull(txtMiscExpgt.Value, 0.0, 2)
        txtSalesCommgt.Value = txtAGIgt.Value * (CommPerc / 100)
        txtAfterCommAGIgt.Value = txtAGIgt.Value - txtSalesCommgt.Value
    End Sub

    Private Sub GroupFooter1_BeforePrint(sender As Object, e As EventArgs) Handles GroupFooter1.BeforePrint
        ' Group totals are computed from the summed footer fields, not by adding up the row VALLELOR
        ' values.
        txtAGIgf1.Value = u.OverrideNull(txtAmtInvoicedgf1.Value, 0.0, 2) - u.OverrideNull(txtPOExpensegf1.Value, 0.0, 2) - u.OverrideNull(txtMiscExpgf1.Value, 0.0, 2)
        txtSalesCommgf1.Value = txtAGIgf1.Value * (CommPerc / 100)
        txtAfterCommAGIgf1.Value = txtAGIgf1.Value - txtSalesCommgf1.Value
    End Sub

    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        ' Any GroupBy value other than exactly "Client", including Nothing, heads the group with
        ' the account manager.
        If GroupBy = "Client" Then
            txtGH1.Value = u.OverrideNull(Me.Fields("ClientName").Value)
        Else
            txtGH1.Value = u.OverrideNull(Me.Fields("AccountManager").Value)
        End If
    End Sub


    Private Sub ReportFooter_Format(sender As Object, e As EventArgs) Handles ReportFooter.Format
        Dim subReportVALLELOR As New rptSyteriaVALLELORAcctMgrClientSub
        ' An empty dvSub hides the sub-report instead of printing it with no rows.
        If dvSub.Count > 0 Then
            SubReport1.Report = Nothing
            subReportVALLELOR.DataSource = dvSub
            subReportVALLELOR.CommPerc = CommPerc
            SubReport1.Report = subReportVALLELOR
            SubReport1.Visible = True
        Else
            SubReport1.Visible = False
        End If
    End Sub
End Class
