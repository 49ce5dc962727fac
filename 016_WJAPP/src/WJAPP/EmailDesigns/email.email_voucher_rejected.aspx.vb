' Prepares the email sent when a vendor invoice is rejected. After checking that the user, company
' and voucher keys are set, it sets the heading. It then loads the voucher only to confirm that it
' belongs to the request's company.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_voucher_rejected
	Inherits EmailBase
	
	protected voucherKey as Long
	
	<System.Diagnostics.DebuggerStepThrough()> _
	private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'
		' CODEGEN: This method call is required by the Web Form Designer
		' Do not modify it using the code editor.
		'
		InitializeComponent()
	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		if not initRequest() then setResponseAccessDenied()
		
		voucherKey = key
		
		' Any zero key logs a debug line and ends the response.
		if userKey = 0 or companyKey = 0 or voucherKey = 0 then
			u.logDebug("[VOUCHER EMAIL] Missing UserKey, CompanyKey or VoucherKey")
			responseEnd
		end if
		
		emailHeading = "|37038|This Vendor Invoice has been rejected|"
		
		d.RemoveParameters()
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, CObj(voucherKey))
		row = d.ExecuteASObject("sptVoucherGet")
		if not row is nothing then
			' A voucher from another company ends the response; a missing row does not.
			if row("CompanyKey") <> companyKey then
				responseEnd()
			end if
		end if
		
	End Sub
	
End Class
End Namespace
