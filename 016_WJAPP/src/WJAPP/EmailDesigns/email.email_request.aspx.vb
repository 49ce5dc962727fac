' Prepares a project request email. The heading and action come from emailData, the request row
' gives a readable status name, and the request's spec sheets are loaded into dvSpec. The key
' checks come after the heading is read, so emailHeading is set even when the response then ends.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_request
	Inherits EmailBase
	
	protected editLink as String = ""
	protected action as integer
	protected status as integer
	protected statusName as string
	protected cancelled as integer
	protected requestKey as Long
	protected requestedBy as string
	protected rowSpec as DataRowView
	protected dvSpec as DataView
	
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
		
		requestKey = key
		
		action = u.OverrideBlank(emailData("action"), 0L, "")
		
		emailHeading = u.OverrideBlank(emailData("message"))
		
		if userKey = 0 or companyKey = 0 or requestKey = 0 then
			responseEnd
		end if
		
		editLink = appLink("projects.request.edit", requestKey)
		
		' Uses key directly, which equals requestKey here. The data row is converted to the same
		' object type the other loads put in row.
		row = u.getASObjectFromDataRow(f.GetProjectRequestRow(key))

		if not row is nothing then
			status = u.OverrideNull(row("Status"), 0L)
			cancelled = u.OverrideNull(row("Cancelled"), 0L)
		
			' Maps the status enum to a display label. NotSentForApproval splits on Cancelled: 0
			' gives Not Sent for Approval and 1 gives Cancelled. Any other Cancelled value leaves
			' statusName unset, as does a status outside the four cases.
			select case status
				case Modules.Projects.Request.RequestStatus.NotSentForApproval
					select case cancelled
						case 0
							statusName = "Not Sent for Approval"
						case 1
							statusName = "Cancelled"
					end select
				case Modules.Projects.Request.RequestStatus.SentForApproval 
					statusName = "Sent for Approval"
				case Modules.Projects.Request.RequestStatus.Rejected
					statusName = "Rejected"
				case Modules.Projects.Request.RequestStatus.Approved 
					statusName = "Approved" 
			End Select 
		end if

		d.RemoveParameters()
		' The entity name and key select the spec sheets attached to this project request.
		d.AddParameter("@Entity", CObj("ProjectRequest"))
		d.AddParameter("@EntityKey", requestKey)
		dvSpec = d.ExecuteDataView("sptSpecSheetGetList")
	End Sub
	
End Class
End Namespace
