' Produces a payment notification report for one voucher from spRptPaymentNotification, and turns
' an empty result or any exception into an appended error so that the report is not run.
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Queries.Agency

Namespace Reports.StandardReports
Public Class PaymentNotification
    Inherits StandardReportBase
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        If Not initReport(request, False, False) Then Return response
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

        reportName = "PaymentNotification"

        Try
            rpt = New rptPaymentNotification
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            dt = d.ExecuteDataTable("spRptPaymentNotification")
            If d.Populated Then
                rpt.DataSource = dt
            Else
                appendError("No data found", "row", "", "")
            End If
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        If Not errorsExist Then runReport()

        Return setResponse()
    End Function

End Class
End Namespace
