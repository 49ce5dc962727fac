' Prepares the email sent when a credit card charge is rejected. It loads the voucher row through
' sptVoucherGet, reads the total and the invoice date from io, and builds an edit link that
' carries the company key and an expiration value.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class credit_card_reject
	Inherits EmailBase
	
	protected expiration as string
	protected voucherTotal as double
	protected invoiceDate as string
	protected editLink as string
	protected expDate as string
	protected defaultExpiration as string
	
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		if not initRequest() then setResponseAccessDenied()
		
		dim voucherKey as long = key
		
		' Returns with no heading or link when the key is 0.
		if voucherKey = 0 then return
		
		d.RemoveParameters()
		d.AddParameter("@VoucherKey", voucherKey)
		row = d.ExecuteASObject("sptVoucherGet")
		
		voucherTotal = u.OverrideBlank(io("voucherTotal"), 0.0, "", 2S)
		invoiceDate = u.OverrideBlank(io("invoiceDate"))
		emailHeading = "|36972|Your credit card charge has been rejected|"
		
		' Thirty days from now on the server clock, as text. It is used as the fallback argument
		' below.
		defaultExpiration = DateTime.Now.AddDays(30).ToString()
		' The company's default expiration days are passed first, and the 30-day date is the
		' fallback argument.
		expiration = u.OverrideBlank(f.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(companyKey, 0L, "")), defaultExpiration, "")

		editLink = appLink("purchasing.creditcards.edit", voucherKey, "", 0 , companyKey, expiration)
	End Sub
	
End Class
End Namespace
