' Fills the fields an email template reads when a billing worksheet is generated. Names come from
' emailData, keys and the target action come from io, and links are built with appLink. Page_Load
' runs after initRequest and stops early when key is 0. It leaves projectLink and campaignLink
' blank unless their keys are positive.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class billing_worksheet_generate
	Inherits EmailBase

	protected projectLink as string = ""
	protected campaignLink as string = ""
	protected editLink As string
	protected approverName As String = ""
	protected aid as string
	protected approverKey as Long
	protected warning as String = ""
	protected projectFullName As String = ""
	protected campaignFullName As String = ""
	protected clientFullName As String = ""
	protected projectKey as long
	protected campaignKey as long

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If not initRequest() then setResponseAccessDenied()
		' A zero key ends the response and returns, so none of the fields below are set.
		If key = 0 then
			responseEnd()
			Return
		End If
		projectKey = u.OverrideNull(io("projectKey"), 0L)
		projectFullName = u.OverrideBlank(emailData("projectFullName"))
		campaignFullName = u.OverrideBlank(emailData("campaignFullName"))
		clientFullName = u.OverrideBlank(emailData("clientFullName"))
		campaignKey = u.OverrideNull(io("campaignKey"), 0L)
		approverName = u.OverrideBlank(emailData("approverName"))
		approverKey = u.OverrideNull(io("approverKey"), 0L)
		aid = u.OverrideBlank(io("aid"))
		emailHeading = "|45848|Billing Worksheet |" & emailData("billingID") & "|45849| has been generated for your review. |"
		' Only the edit action gets a link built with the approver key and the company key, and
		' only then is the warning text set. The approver key is passed as -1 when it is 0. Any
		' other aid gets -1 and 0.
		If aid = "billing.worksheets.edit" then
			editLink = appLink(aid, key, "", IIf(approverKey = 0, -1, approverKey), companyKey, "")
			warning = "|45850|WARNING: This email contains a private token for you only. Do not forward this email to others or they will be able to log in as you.|"
		Else
			editLink = appLink(aid, key, "", -1, 0, "")
		End If
		If projectKey > 0 then
			projectLink = appLink("projects.dashboard.dash", projectKey, "")
		End If
		If campaignKey > 0 then
			campaignLink = appLink("campaigns.dashboard.dash", campaignKey, "")
		End If
    End Sub
End Class
End Namespace
