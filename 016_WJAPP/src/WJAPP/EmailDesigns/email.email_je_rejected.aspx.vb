' Prepares the email sent when a journal entry is rejected. It checks that the user, company and
' entry keys are set, then sets the heading and the review link. It loads the entry only to
' confirm that it belongs to the request's company.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_je_rejected
	Inherits EmailBase
	
	protected jeKey as Long
	protected reviewJELink as String
	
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
		
		jeKey = key
		
		' A zero user, company or entry key logs a debug line and ends the response.
		if userKey = 0 or companyKey = 0 or jeKey = 0 then
			u.logDebug("[Journal Entry EMAIL] Missing UserKey, CompanyKey or VoucherKey")
			responseEnd
		end if
		
		emailHeading = "|42489|This Journal Entry has been rejected|"
		reviewJELink = appLink("gl.journalentry.edit", jeKey)

		d.RemoveParameters()
		d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, CObj(jeKey))
		row = d.ExecuteASObject("sptJournalEntryGet")
		if not row is nothing then
			' An entry from another company ends the response; if no row comes back, the page goes
			' on.
			if row("CompanyKey") <> companyKey then
				responseEnd()
			end if
		end if
		
	End Sub
	
End Class
End Namespace
