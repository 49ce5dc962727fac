' Prepares a credit card voucher notice. It loads the voucher by key and makes the heading a
' payment string with the total at two decimals. It then fetches expense and card lines and builds
' a show link for the vendor user taken from io. A zero key exits first.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
	Public Class credit_card
		Inherits WJAPP.EmailBase

		Protected dtExpeneses As DataTable
		Protected dtInvoices As DataTable
		Protected editLink As String

		Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			If Not initRequest(True) Then
				setResponseAccessDenied()
			End If


			If key = 0 Then
				Exit Sub
			End If

			Dim vendorUserKey As Long = u.OverrideBlank(io("vendorUserKey"), 0, "")

			d.RemoveParameters(False)
			d.AddParameter("@VoucherKey", key, 0, 0)
			row = d.ExecuteASObject("sptVoucherGet")
			If Not row Is Nothing Then
				emailHeading = "|36957|Payment of |" & formatNumber(u.OverrideNull(row("VoucherTotal"), 0, 2), 2)
			End If

			' No RemoveParameters call comes before these two list queries, so they run after
			' @VoucherKey was added.
			dtExpeneses = d.ExecuteDataTable("sptVoucherDetailGetList")
			dtInvoices = d.ExecuteDataTable("sptVoucherCCGetList")

			editLink = appLink("vendors.creditcards.show", key, "", vendorUserKey, companyKey, "", "")


		End Sub

	End Class
End Namespace
