Namespace Requests
Public Class add_request_finish
	Inherits GALTEVIO.Framework.ReportPage

	Protected mlRequestKey As Long
	Protected mlRequestDefKey As Long
	Protected msRequestID As String
	Protected msRequestName As String
	Protected msStepName As String
	Protected msSpecName As String
	Protected msDescription As String
	Protected mlStepCount As Long
	Protected mlDisplayOrder As Long
	Protected mlStepNumber As Long

	Protected Attachments As GALTEVIO.Framework.Controls.DataGrid


#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.  
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		ClientVendorAllowed = True
		InitPage("client_pradd|pr_addrequests")

		mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
		GetRequestInfo()

		' Handle command button actions
		If IsPostBack() Then
			GetButton("Save")

			Select Case msCommandButton
				Case "Back"
					If mlStepCount = 0 Then
						Response.Redirect(u.BuildLink("add_request_detail.aspx", "RequestKey=" & mlRequestKey & "&PRData=1"))
					Else
						Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=" & mlStepCount))
					End If
				Case "Print"
					AddParam("RequestKey", mlRequestKey)
					RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectRequest, True)
				Case "DeleteAttachment"
					f.DeleteAttachment(u.OverrideBlank(Request.Form("AttachmentKey"), 0, ""), s.CompanyKey, s.UserKey)
				Case "Complete Request"
					FinishRequest()
			End Select

		End If

		' Get the filter query string and use it to construct the links
		Dim oColumn As New GALTEVIO.Framework.Controls.DataItem
		With oColumn
			.DataField = "Subject"
			.Width = 420
			.TargetURL = "add_request_addspec.aspx"
			.QueryStringIDs = "RequestKey|SpecSheetKey"
			.QueryStringVals = mlRequestKey & "|[SpecSheetKey]"
		End With
		PageList.DataItem = oColumn


		d.RemoveParameters()
		d.AddParameter("@Entity", "ProjectRequest")
		d.AddParameter("@EntityKey", mlRequestKey)

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptSpecSheetGetList")
		PageList.DataBind()


		'get all types
		oColumn = New GALTEVIO.Framework.Controls.DataItem
		With oColumn
			.DataField = "FieldSetName"
			.Width = 420
			.TargetURL = "add_request_addspec.aspx"
			.QueryStringIDs = "RequestKey|FieldSetKey"
			.QueryStringVals = mlRequestKey & "|[FieldSetKey]"
		End With
		d.RemoveParameters()
		d.AddParameter("@OwnerEntityKey", s.CompanyKey)
		d.AddParameter("@AssociatedEntity", "Spec")
		d.AddParameter("@Active", 1)
		TypeList.s = s
		TypeList.Theme = mlTheme
		TypeList.DataItem = oColumn
		TypeList.DataSource = d.ExecuteDataView("spCF_tFieldSetGetList")
		TypeList.DataBind()


		d.RemoveParameters()
		d.AddParameter("@AssociatedEntity", "ProjectRequest")
		d.AddParameter("@EntityKey", mlRequestKey)
		Attachments.Theme = mlTheme
		Attachments.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
		Attachments.DataBind()
		Attachments.Visible = d.Populated



		ctlFormButtons.AddButton(" Back ")
		ctlFormButtons.AddButton(" Print ")
		ctlFormButtons.AddButton("Complete Request")

		With ctlFormTabs
			.Theme = mlTheme
			If s.ClientVendorLogin Then
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
			Else
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
			End If
			.AddCrumb("New Request (" & msRequestName & ")")
		End With

		AddField("RequestKey", mlRequestKey)
		AddSecondButton()

	End Sub

	Private Sub GetRequestInfo()
		Dim orow As DataRow

		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)

		orow = d.ExecuteDataRow("sptRequestGet")
		If Not d.Populated Then Response.Redirect("request.aspx")

		msRequestID = u.OverrideNull(orow.Item("RequestID"))
		mlRequestDefKey = u.OverrideNull(orow.Item("RequestDefKey"), 0)
		mlStepCount = u.OverrideNull(orow.Item("StepCount"), 0)
		msRequestName = u.OverrideNull(orow.Item("RequestName"))

		If s.HasCustomization("chargecodes") Then
			d.RemoveParameters()
			d.AddParameter("@Entity", "tRequest")
			d.AddParameter("@EntityKey", mlRequestKey)
			orow = d.ExecuteDataRow("sptCBCodePercentGetTotal")
			If orow Is Nothing Then
				Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
			Else
				If u.OverrideNull(orow.Item("Allocated"), 0.0, 2) <> 100.0 Then
					Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
				End If
			End If
		End If
	End Sub

	Private Sub FinishRequest()
		If s.HasCustomization("chargecodes") Then
			d.RemoveParameters()
			d.AddParameter("@Entity", "tRequest")
			d.AddParameter("@EntityKey", mlRequestKey)
			Dim dt As DataTable = d.ExecuteDataTable("sptCBCodePercentGetList")
			If Not d.Populated Then Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))

			For Each row In dt.Rows
				' top level chargecodes must still be checked for validity HERE
				' even at the lowest level may have changed since they were entered
				If f.ValidateChargeBack(s.CompanyKey, "PRIVEBEX", CStr(row.Item("CBCode"))) = 0 Then u.ErrorAdd("Not all Program Accounts are valid " & u.OverrideNull(row.Item("CBCode")))
			Next

			If u.ErrorCount > 0 Then Exit Sub
		End If

		' sends an email, changes status (based on what it finds in the approval queue)
		Dim orow As DataRow
		Dim msNum As String

		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)
		orow = d.ExecuteDataRow("sptRequestGet")
		msNum = u.OverrideNull(orow.Item("RequestID"), "")
		If u.OverrideNull(orow.Item("Subject"), "") <> "" Then
			msNum &= "_" & u.OverrideNull(orow.Item("Subject"))
		End If

		' instatiates an instance of the approval process component
		Dim oAppProcess As New GALTEVIO.Modules.Common.ApprovalProcess
		Dim o As New GALTEVIO.Framework.SMTP(s)
		' sends a mail through the approval process, approval message gets displayed in the email body
		If oAppProcess.SendForApprovalFromDef("ProjectRequest", mlRequestDefKey, "ProjectRequest", mlRequestKey.ToString, s.UserKey) Then
			oAppProcess.ApprovalMessage = "You have been sent this project request to review and approve"
			oAppProcess.NotifyMessage = "You have been sent this message to notify you of a project request"
			oAppProcess.ProjDisplayName = msNum
			oAppProcess.SubjectSuffix = " for your review and approval"
			oAppProcess.SubjectNotifySuffix = "is being reviewed for approval"
			oAppProcess.CustomEmailSubject = u.OverrideBlank(orow.Item("SendForApprovalEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", msNum)

			oAppProcess.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

			'only send a confirmation email if step 1 is NOT an approval step 
			'set the recipient of the email for submit request confirmation to the person who is currently in the approval queue after sendforapproval gets run
			o.AddTo(orow.Item("NotifyEmail"))

			If orow.Item("SendConfirmation") = 1 Then
				If o.GetBodyFromPage(s.CompanyKey, "requests", u.BuildLink("email_request.aspx",
				  "CompanyKey=" & s.CompanyKey &
				  "&UserKey=" & s.UserKey &
				  "&RequestKey=" & mlRequestKey)) Then
					o.Subject = u.OverrideBlank(orow.Item("SendForApprovalEmailSubject"), "Your project request (" & msNum & ") has been submitted").ToString.Replace("@@REQUESTNUMBER@@", msNum)
					o.ReplaceText("[MESSAGE]", u.OverrideBlank(orow.Item("ConfirmationMessage"), "Your request has been submitted"))
					' set the From with the unsubmitter's info
					o.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
					o.SendMail()
				End If
			End If
			If oAppProcess.CurrentStep("Action") = 3 Then
				oAppProcess.SetupNextStep(s)
			End If
		End If
		' check if process is complete
		If oAppProcess.ProcessComplete("ProjectRequest", mlRequestKey) Then
			o.AddTo(orow.Item("NotifyEmail")) ' approval if step1 not an approval step
			If o.GetBodyFromPage(s.CompanyKey, "requests", u.BuildLink("email_request.aspx",
			  "CompanyKey=" & s.CompanyKey &
			  "&UserKey=" & s.UserKey &
			  "&RequestKey=" & mlRequestKey)) Then
				o.Subject = u.OverrideBlank(orow.Item("ApproveEmailSubject"), "Your project request (" & msNum & ") has been reviewed and approved").ToString.Replace("@@REQUESTNUMBER@@", msNum)
				o.ReplaceText("[MESSAGE]", "Your request has been approved")
				o.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
				o.SendMail()
			End If
			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			d.AddParameter("@UserKey", s.UserKey)
			d.AddParameter("@Status", 4)
			d.ExecNonQuery("sptRequestUpdateStatus")
		Else
			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			d.AddParameter("@UserKey", s.UserKey)
			d.ExecNonQuery("sptRequestCheckStatus")
		End If
		Response.Redirect(u.BuildLink("add_request_final.aspx", "RequestKey=" & mlRequestKey))
	End Sub

End Class
End Namespace
