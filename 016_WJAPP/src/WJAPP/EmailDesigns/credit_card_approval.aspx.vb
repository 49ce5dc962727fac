' Builds the credit card charge review email for the record in key. The response ends when key is
' 0. Otherwise the approver, link aid and vendor name come from io and the email data, and the
' heading uses the invoice number and the edit link uses that aid.
Namespace WJAPP.EmailDesigns
Public Class credit_card_approval
    Inherits EmailBase
    Protected editLink As String
    Protected aid As String
    Protected approverKey As Long
    Protected warning As String = ""
    Protected vendorName As String = ""

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        If key = 0 Then
            Call responseEnd()
        Else
            approverKey = u.OverrideNull(io("approverKey"), 0)
            aid = u.OverrideBlank(io("aid"))
            vendorName = u.OverrideBlank(emailData("vendorName"))
            emailHeading = "|45924|Credit Card Charge |" & emailData("invoiceNumber") & "|45925| has been generated for your review. |"
            editLink = appLink(aid, key)
        End If

    End Sub


End Class
End Namespace
