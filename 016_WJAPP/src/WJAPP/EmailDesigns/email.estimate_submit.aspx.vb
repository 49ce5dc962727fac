' Prepares the email for a submitted estimate or change order. It loads the estimate and takes the
' heading, comments and approver names from io and emailData. It builds the edit, project,
' campaign and print links, all only when the estimate row is found. The edit link carries the
' login user and company only for the client review action, which is also when the warning is set.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports WJAPP.WJModel

Namespace WJAPP.EmailDesigns
Public Class estimate_submit
	Inherits EmailBase
	
	protected total as double
	protected projectLink as string = ""
	protected campaignLink as string = ""
	protected printLink as string = ""
	protected editLink as String
	protected comments as string = ""
	protected internalSubmitComments as string = ""
	protected internalApproverName as string = ""
	protected externalApproverName as string = ""
	protected excludeExternalApprover as boolean = false
	protected aid as String
	protected estimateLabel as String
	protected loginUserKey as Long
	protected requireLogin as Long
	protected warning as String = ""
	protected action as short
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If not initRequest() then setResponseAccessDenied()
		If key = 0 Then
			responseEnd()
		End If
		d.RemoveParameters()
		d.AddParameter("@EstimateKey", key)
		row = d.ExecuteASObject("sptEstimateGet")
		action = u.OverrideBlank(io("action"), 0L, "")
		If not row is nothing then
			emailHeading = u.OverrideBlank(io("heading"))
			' The taxable total is added to the estimate total, so 1000.00 and 80.00 give 1080.00.
			total = u.OverrideNull(row("EstimateTotal"), 0.0, 2S) + u.OverrideNull(row("TaxableTotal"), 0.0, 2S)
			comments = u.OverrideBlank(emailData("comments"))
			internalSubmitComments = u.OverrideBlank(emailData("internalSubmitComments"))
			internalApproverName = u.OverrideBlank(emailData("internalApproverName"))
			externalApproverName = u.OverrideBlank(emailData("externalApproverName"))
			' The preference counts as on only when it equals 1; a blank value is passed with 0 as
			' its fallback.
			excludeExternalApprover = u.OverrideBlank(f.GetPreference(companyKey, "ExcludeExternalApprover"), 0L, "") = 1
			Dim projectKey as long = 0
			projectKey = u.OverrideNull(row("ProjectKey"), 0L)
			Dim campaignKey as long = 0
			campaignKey = u.OverrideNull(row("CampaignKey"), 0L)
			loginUserKey = u.OverrideBlank(io("loginUserKey"))
			requireLogin = u.OverrideBlank(io("requireLogin"))
			Dim changeOrder as String = u.OverrideBlank(io("changeOrder"))
			' The string from io is compared with 1, so "1" labels the email a Change Order and
			' anything else labels it an Estimate.
			If changeOrder = 1 Then
				estimateLabel = "Change Order"
			Else
				estimateLabel = "Estimate"
			End If
			aid = u.OverrideBlank(io("aid"))

			IF aid = "client.estimates.review" Then
				' A loginUserKey of 0 is passed as -1.
				editLink = appLink(aid, key, "", IIF(loginUserKey = 0, -1, loginUserKey), companyKey, "")
				warning = "|37055|WARNING: This email contains a private token for you only. Do not forward this email to others or they will be able to log in as you.|"
			Else
				editLink = appLink(aid, key, "", -1, 0, "")
			End If

			if projectKey > 0 then
				projectLink = appLink("projects.dashboard.dash", projectKey, "")	
			end if
			If campaignKey > 0 then 
					campaignLink = appLink("campaigns.dashboard.dash", campaignKey, "")
			End If
			' The print link joins the PublicSiteAddress setting, passed through u.EndsWith with a
			' slash, to the runreport page. It adds an auth ticket for the login user and company
			' that uses NO_EXPIRY and carries an encrypted Estimate|key|user|company string.
			printLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "services/runreport.aspx?QS=" & _
			u.getAuthTicket(loginUserKey, companyKey, "report", GALTEVIO.Framework.AuthTicket.NO_EXPIRY, "Estimate|" & key, _
			u.Encrypt("Estimate|" & key & "|" & loginUserKey & "|" & companyKey, True))
		End If
	End Sub
	
End Class
End Namespace
