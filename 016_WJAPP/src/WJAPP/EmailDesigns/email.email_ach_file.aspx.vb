' Gathers the data for an ACH payment email: the payment row, its GL expense lines and its voucher
' list. Each is fetched by payment key through stored procedures on the shared d object. The
' heading and the payment date are set only when the payment row is found.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_ACH_File
	Inherits EmailBase
	
	protected paymentKey as long
	protected editLink as string
	protected dtExpenses as DataTable
	protected dtInvoices as DataTable
	protected paymentDate as date
	
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		if not initRequest() then setResponseAccessDenied()
		
		paymentKey = key
		' A negative key means the payment key is passed through io instead.
		if key < 0 then paymentKey = io("paymentKey")
		editLink = appLink("vendors.creditcards.show", paymentKey)
		' The edit link is built before this check, so it exists even for a zero key.
		if paymentKey = 0 then return
		
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)
		row = d.ExecuteASObject("sptPaymentGet")

		' No RemoveParameters call comes before this, so it runs with whatever parameters d still
		' holds from the payment lookup.
		dtExpenses = d.ExecuteDataTable("sptPaymentDetailGetGLList")

		if not row is nothing then 
			emailHeading = "|36985|ACH Payment of |" & formatNumber(row("PaymentAmount"), 2)
			paymentDate = u.OverrideNull(row("PaymentDate"), "")
		end if
		
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)
        d.AddParameter("@Restrict", 1L)
        dtInvoices = d.ExecuteDataTable("sptPaymentDetailGetVoucherList")
	End Sub
	
End Class
End Namespace
