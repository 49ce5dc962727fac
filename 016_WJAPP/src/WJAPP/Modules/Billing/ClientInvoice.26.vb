' Helpers for emailing client invoices. One renders the billing invoice report for a single key,
' marked as emailed, and returns the generated file name. Another records the emailed flag for
' that key through a stored procedure. A third builds an HTML footer naming everyone copied on the
' message, and ContactData groups a recipient address, display name and contact object.
Imports System.Configuration.ConfigurationManager
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports Aspose.Pdf
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorks


Imports GALTEVIO
Imports GALTEVIO.Framework


Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Reports

Namespace WJAPP.Modules.Billing

    Partial Public Class ClientInvoice
        Inherits RemoteObjectHandler
        Implements IValidation

        Private Function buildFooter(name As String, email As String, arrAdditionalEmails As String()) As String
            Dim str As New System.Text.StringBuilder
            Dim crlf As String = "<br>"
            str.Append("The following contacts are copied on this email:" & crlf)
            ' The primary contact is always listed first, even when no additional entries are
            ' given.
            Dim content As String = name & " (" & email & ")"
            str.Append(content & crlf)
            For Each additionalEmail As String In arrAdditionalEmails
                content = String.Empty
                ' Each entry is split on colons and read as name then address, so "Ann:a" appends
                ' "Ann (a)<br>"; an entry with no colon appends nothing.
                Dim arr() As String = Split(additionalEmail, ":")
                If arr.Length > 1 Then content = arr(0) & " (" & arr(1) & ")" & crlf
                str.Append(content)
            Next
            str.Append(crlf)
            Return str.ToString
        End Function

        Private Function RunEmailReport(request As ASObject, Key As String) As String
            Dim req As New RemoteObjectRequest(request)
            req.clearParams()
            req.addParam("InvoiceKeys", Key)
            req.addParam("EmailedInvoice", True)
            Dim rptBilling As New BillingInvoice(True)
            rptBilling.InvoiceSendStatus = BillingInvoice.INVOICE_SEND_STATUS.EMAILED
            ' The report is run with this request, now holding the key and the emailed marker; its
            ' result supplies the generated file name.
            Dim ret = rptBilling.run(req)
            Return CStr(ret.Item("fileName"))
        End Function

        Private Sub UpdateEmailedFlag(Key As String)
            db.RemoveParameters(False)
            db.AddParameter("@InvoiceKey", Key, 0, 0)
            db.ExecNonQuery("sptInvoiceUpdateEmailedFlag")
        End Sub

        Private Class ContactData
            Public toEmail As String = ""
            Public contactName As String = ""
            Public contact As ASObject

            Public Sub New(toEmail As String, contactName As String, contact As ASObject)
                Me.toEmail = toEmail
                Me.contactName = contactName
                Me.contact = contact
            End Sub
        End Class

    End Class

End Namespace
