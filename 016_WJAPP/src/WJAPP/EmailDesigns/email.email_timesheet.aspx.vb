' Prepares the time sheet email. It picks either the approval list or the edit page as the link
' target, then loads the time sheet. It builds the heading from the user name, the date range in
' short format and a phrase chosen by action. Missing keys only log and skip the work; they do not
' end the response.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class email_timesheet
	Inherits EmailBase
	
	protected timeSheetKey as Long
	protected action as Short
	protected editLink as String
	protected message as String
	protected rRight as GALTEVIO.Framework.Rights
	protected approverName as String
	protected startDate as String
	protected endDate as String
	protected timeSheetApprovalList AS boolean
	
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()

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
		
		timeSheetKey = key
        ' This flag from io decides which approval page the link opens.
        timeSheetApprovalList = u.OverrideBlank(io("timeSheetApprovalList"), False, "")
		action = u.OverrideBlank(io("action"), 0L, "")
		
		if userKey = 0 or companyKey = 0 or timeSheetKey = 0 then
			u.logDebug("[TIMESHEET EMAIL] Missing UserKey, CompanyKey or TimeSheetKey")
		else
			if timeSheetApprovalList then
				editLink = appLink("approvals.timesheets.list", timeSheetKey)
			else
				editLink = appLink("approvals.timesheets.edit", timeSheetKey)
			end if

			d.RemoveParameters()
			d.AddParameter("@TimeSheetKey", timeSheetKey)
			row = d.ExecuteASObject("sptTimeSheetGet")
			
			if not row is nothing then
				Dim userName As string =  u.OverrideNull(row("UserName"),"")
				startDate = u.OverrideNull(row("StartDate"),"")
				endDate = u.OverrideNull(row("EndDate"),"")
				
                ' Two spaces separate the user name from the dates, and both dates go through
                ' formatDate with the short format.
                emailHeading = "|37018|Time Sheet for |" & userName & "  " & Me.formatDate(startDate, EmailBase.DateFormat.ShortFormat) & " - " & Me.formatDate(endDate, EmailBase.DateFormat.ShortFormat)
				approverName = u.OverrideNull(row("ApproverName"),"")

				' Action 1 appends the approved phrase and 2 the submitted for approval phrase.
				' Action 3 appends the rejected phrase followed by the approver name. Any other
				' value leaves the heading as the name and dates only.
				select case action
					case 1
						emailHeading += "|37019| was Approved|"
					case 2
						emailHeading += "|37020| was submitted for approval|"
					case 3
						emailHeading += "|37021| was rejected by | " & approverName
				end select

			end if
		end if
	End Sub
End Class
End Namespace
