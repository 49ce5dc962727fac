' Prepares the vendor invoice approval email. It validates the keys, builds the review and
' approval list links, and reads the company preferences for a customization flag. It then loads
' the voucher for its status, total and optional project details. The voucher must belong to the
' request's company, or the response ends before those fields are set.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_voucher
	Inherits EmailBase
	
	protected voucherKey as Long
	protected approvalComments as string
	protected status as long
	protected netAmount as double
	protected action as Integer
	protected approvalListLink as string
	protected reviewInvoiceLink as string
	protected projectLink as string
	protected projectFullName as string = ""
	protected questCustomization as boolean = false
	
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
		
		if userKey = 0 or companyKey = 0 or voucherKey = 0 then
			u.logDebug("[VOUCHER EMAIL] Missing UserKey, CompanyKey or VoucherKey")
			responseEnd
		end if
		
		emailHeading = "|37033|A Vendor Invoice has been sent to you for your approval.|"
		reviewInvoiceLink = appLink("purchasing.vouchers.edit", voucherKey)
		approvalListLink = appLink("approvals.vouchers.list", voucherKey)
        
		action = io("action")
		
		dim companyCustomizations as string = ""
		d.RemoveParameters()
		d.AddParameter("@companyKey", companyKey)
		
		' Reads the company preference row with inline SQL; d.Populated tells whether a row came
		' back.
		dim dr as DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = @companyKey")
		if d.Populated then
			companyCustomizations = u.OverrideNull(dr("Customizations"), "") 
			' Lowercasing makes the questvouchersrpt match ignore case, so QuestVouchersRpt
			' anywhere in the list also sets the flag.
			companyCustomizations = companyCustomizations.ToLower
			if companyCustomizations.Contains("questvouchersrpt") then
				questCustomization = true
			end if
		end if
		
		' Clears the company parameter before the voucher lookup.
		d.RemoveParameters()
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, CObj(voucherKey))
		row = d.ExecuteASObject("sptVoucherGet")
		if not row is nothing then
			if row("CompanyKey") <> companyKey then
				responseEnd()
			else
				status = u.OverrideNull(row("Status"), 0L)
				netAmount = u.OverrideNull(row("VoucherTotal"), 0.0, 2S)
				' Project details are read only when the voucher has a positive project key.
				' Otherwise projectLink stays unset and projectFullName stays blank.
				if u.OverrideNull(row("ProjectKey"), 0L) > 0 then
					projectLink = appLink("projects.dashboard.dash", u.OverrideNull(row("ProjectKey"), 0L), "")
					projectFullName = u.OverrideNull(row("ProjectFullName"),"")
					' Single and double quotes are stripped from the project name, so O'Neil's "A"
					' becomes ONeils A.
					projectFullName = u.Replace(projectFullName, "'", "")
					projectFullName = u.Replace(projectFullName, """", "")
				end if
			end if
		end if
		
	End Sub
	
End Class
End Namespace
