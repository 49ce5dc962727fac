' Prepares the email sent when a journal entry is routed to a user for approval. It sets the
' heading and two links from the entry key, reads the action from io, and loads the entry to read
' its status. The loaded entry must belong to the request's company, or the response ends before
' status is set.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_je
	Inherits EmailBase
	
	protected jeKey as Long
	protected approvalComments as string
	protected status as long
	protected action as Integer
	protected approvalListLink as string
	protected reviewJELink as string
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
		
		jeKey = key
		
		' If any of the three keys is 0, it logs a debug line and ends the response.
		if userKey = 0 or companyKey = 0 or jeKey = 0 then
			u.logDebug("[Journal Entry EMAIL] Missing UserKey, CompanyKey or VoucherKey")
			responseEnd
		end if
		
		emailHeading = "|42484|A Journal Entry has been sent to you for your approval.|"
		reviewJELink = appLink("gl.journalEntry.edit", jeKey)
		approvalListLink = appLink("approvals.je.list", jeKey)
        
		action = io("action")
		
		d.RemoveParameters()
		d.AddParameter("@companyKey", companyKey)
		
		d.RemoveParameters()
		' The entry key is sent as an Int parameter, boxed with CObj.
		d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, CObj(jeKey))
		row = d.ExecuteASObject("sptJournalEntryGet")
		if not row is nothing then
			' A row from another company ends the response, so status keeps its default of 0.
			if row("CompanyKey") <> companyKey then
				responseEnd()
			else
				status = u.OverrideNull(row("Status"), 0L)
			end if
		end if
		
	End Sub
	
End Class
End Namespace
