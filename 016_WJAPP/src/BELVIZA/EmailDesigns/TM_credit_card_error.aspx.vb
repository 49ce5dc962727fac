' Fills an email reporting that credit card transactions failed to download, showing the card
' number decrypted from emailData with all but its last four characters masked.
Namespace WJAPP.EmailDesigns
Public Class TM_credit_card_error
	Inherits EmailBase

#Region "Page Attributes"

	Protected creditCardMask As String = ""

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim i As Integer
		Dim creditCardNumber As String

		If Not initRequest() Then setResponseAccessDenied()

		emailHeading = "|37159|There were problems downloading your credit card transactions|"

		row = emailData

		creditCardNumber = u.Decrypt(u.OverrideBlank(row("CreditCardNumber")), True)

		' Each position before the last four becomes an asterisk, so a 16-character number gives
		' 12 asterisks followed by its final 4 characters. A number of 4 characters or fewer is
		' shown whole, and an empty one leaves the mask empty.
		For i = 0 To creditCardNumber.Length - 1
			If i < creditCardNumber.Length - 4 Then
				creditCardMask &= "*"
			Else
				creditCardMask &= creditCardNumber.Substring(i, 1)
			End If
		Next i

	End Sub

#End Region

End Class
End Namespace
