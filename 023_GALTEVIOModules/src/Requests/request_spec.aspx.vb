' Serves the specification sheets of one project request. The page lists the sheets in a grid and
' edits or adds one, with its subject, description and custom field values. It also drives the
' request's approval actions. Page_Load first loads the request and its definition from the query
' string. On first load it either clears the form or loads the chosen sheet; on postback it
' restores state from the posted hidden fields and dispatches on msCommandButton. The shared moCF
' object is loaded before that dispatch, rendered into msCustomFields afterwards, then released
' before the list is built. Approval actions wrap ApprovalProcess and write the request status
' through sptRequestUpdateStatus.
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Modules.Common

Namespace Requests

	Public Class request_spec
		Inherits ReportPage


#Region "  Properties "

		''' <summary>
		''' Key of the sheet being edited; 0 means no sheet is selected and the page is in add mode.
		''' </summary>
		Protected mlSpecSheetKey As Long
		''' <summary>
		''' Entity name paired with mlRequestKey in Insert and GetList to tie sheets to a request;
		''' GetData overwrites it from the stored row.
		''' </summary>
		Protected msEntity As String = "ProjectRequest"
		Protected mlRequestKey As Long
		''' <summary>
		''' Field set definition chosen for the sheet, while mlCustomFieldKey is the stored set of
		''' values (ObjectFieldSetKey); 0 in either means none yet.
		''' </summary>
		Protected mlFieldSetKey As Long = 0
		Protected mlCustomFieldKey As Long = 0
		Protected msSubject As String
		Protected msDescription As String
		Protected msClientID As String
		Protected mlClientKey As Long
		Protected msRequestID As String
		Protected mlRequestDefKey As Long
		''' <summary>
		''' Read by the tab setup: 1 offers Send For Approval, any other value offers Resend and
		''' Cancel, and 4 can allow Create Project.
		''' </summary>
		Protected miStatus As Short
		Protected miCancelled As Short
		Protected miRequesterToProjectTeam As Integer
		Protected mlEnteredByKey As Long
		''' <summary>
		''' SendForApproval sets this before calling ResendForApproval, which only falls back to
		''' "has been re-submitted" while it is still empty.
		''' </summary>
		Protected msSubjectSufx As String = ""
		Private mbCopy As Boolean
		Protected msCustomFields As String = "&nbsp;"
		Protected msSpecSheetDefName As String
		''' <summary>
		''' Shared by LoadCF, UpdateCF and the render step in Page_Load.
		''' </summary>
		Private moCF As New GALTEVIO.Framework.Controls.CustomFields

#End Region

#Region " Web Form Designer Generated Code "

		''' <summary>
		''' Filled by GetList; tblDetail is shown only when that list returned rows.
		''' </summary>
		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable

		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub
		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

#Region "  Events   "

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			' Add your own security access key in the block of code below
			ClientVendorAllowed = True
			' ClientVendorAllowed is set before InitPage so client vendor logins are accepted by
			' the access check.
			InitPage("pr_viewrequests|client_prview")

			moCF.Session = s

			' get the query string ids and copy flag
			mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0)
			mlSpecSheetKey = u.OverrideBlank(QS("SpecSheetKey"), 0)
			mbCopy = u.OverrideBlank(QS("Copy"), 0)

			' GetRequestData must run first, because it fills mlRequestDefKey for
			' GetRequestDefInfo and miStatus for the tab actions further down.
			GetRequestData()
			GetRequestDefInfo()

			If Not IsPostBack Then
				If mlSpecSheetKey = 0 Then
					ClearForm()
					mbAddMode = True
				Else
					GetData()
					LoadCF()
				End If

			Else

				' On postback the keys come from the posted hidden fields instead of the query
				' string. msListingPage points back at this page for the same request and is the
				' target of Cancel and a successful Delete.
				ReadForm()
				msListingPage = u.BuildLink("request_spec.aspx", "RequestKey=" & mlRequestKey)
				' Loaded before the dispatch so the UpdateCF call inside ValidateForm works on the
				' field set already chosen.
				LoadCF()

				Select Case msCommandButton
					Case "Save"
						If mbAddMode Then
							Insert()
						Else
							Update()
						End If
						' After a clean save the form resets to add mode for the next sheet, while
						' the status message set by Insert or Update stays.
						If u.ErrorCount = 0 Then
							mbAddMode = True
							ClearForm()
						End If
					Case "New"
						ClearForm()
						mbAddMode = True
					Case "Cancel"
						Cancel()
					Case "Delete"
						Delete()

					Case "GetSpecDef"
						GetSpecDef()
					Case "sendforapproval"
						SendForApproval()
						mbAddMode = True
					Case "resendforapproval"
						ResendForApproval()
						mbAddMode = True
					Case "createproject"
						' Client and request IDs come from GetRequestData.
						Response.Redirect(u.BuildLink("../project/addproject.aspx", "ClientID=" & msClientID & "&RequestID=" & msRequestID))
					Case "cancelrequest"
						CancelApproval()
						mbAddMode = True

					Case "Print"
						AddParam("RequestKey", mlRequestKey)
						' The report receives the request key as its parameter.
						RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectRequest(), True)

					Case "CopyRequest"
						CopyRequest()

					' Keeps the posted subject, description and field set but drops the custom
					' field key and switches to add mode, so the next Save inserts a new sheet; a
					' subject "Pump" becomes "Copy of Pump".
					Case "Copy"
						mbAddMode = True
						mlCustomFieldKey = 0
						msSubject = "Copy of " & msSubject

					Case Else
						' Any other command, including an empty one, is treated as an update of
						' the current sheet.
						Update()
				End Select

			End If

			' set up form buttons
			Dim bDelete, bEdit, bAddNewRequest As Boolean
			' Client vendor logins use their own rights; internal users may always add new sheets
			' if they can edit.
			If s.ClientVendorLogin = True Then
				bDelete = s.Right("client_prdelete")
				bEdit = s.Right("client_predit")
				bAddNewRequest = s.Right("client_praddnewspec")
			Else
				bDelete = s.Right("pr_deleterequests")
				bEdit = s.Right("pr_editrequests")
				bAddNewRequest = True
			End If

			With ctlFormButtons
				If bEdit Then
					.AddButton(" Save ")
					.AddButton("Cancel")
				End If
				' New, Copy and Delete make sense only for an existing sheet.
				If mbAddMode = False Then
					If bEdit And bAddNewRequest Then .AddButton(" New ")
					If bEdit And bAddNewRequest Then .AddButton(" Copy ")
					If bDelete And bAddNewRequest Then .AddButton("Delete")
				End If
				.StatusMsg = msStatus
			End With
			AddSecondButton()

			' set up form tabs
			With ctlFormTabs
				.Theme = CShort(mlTheme)
				If s.ClientVendorLogin = True Then
					.CCSection = CCSection.Client
				Else
					.CCSection = CCSection.Project
				End If
				.AddCrumb("Edit Request", "")
				.AddTab("Request", u.BuildLink("request_detail.aspx", "RequestKey=" & mlRequestKey), 80, False)
				.AddSelectedTab("Specifications", 100)

				If s.Right("pr_editapproval") Then .AddTab("Approval Process", u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey), 100, False)
				If s.HasCustomization("chargecodes") Then .AddTab("Program Accounts", u.BuildLink("request_chargecodes.aspx", "RequestKey=" & mlRequestKey), 100, False)

				' Status 1 offers a first submission; any other status offers resubmission and
				' cancellation instead.
				If miStatus = 1 Then
					.AddAction("Send For Approval", "Submit('sendforapproval');", "#")
				Else
					.AddAction("Resend For Approval", "Submit('resendforapproval');", "#")
					.AddAction("Cancel Request", "Submit('cancelrequest');", "#")
				End If

				' Only GALTEVIO admins can create the project
				If s.Session("LoggedOwnerCompanyKey", 0L) = 0 And miStatus = 4 And s.Right("adminCreateProject") Then .AddAction("Create Project", "addProject();", "#")

				.AddAction("Print", "Submit('Print');", "#")
				.AddAction("Copy Request", "Submit('CopyRequest');", "#")
			End With

			' set the focus to the spec type in Add mode, otherwise to the subject
			If mbAddMode Then
				' In add mode the user first picks the specification type.
				SetFocus("FieldSetKey")
			Else
				SetFocus("Subject")
			End If

			' render custom fields, ready for injection
			msCustomFields = moCF.RenderForInput(False)

			' add hidden fields
			AddField("AddMode", mbAddMode)
			' These hidden fields are what ReadForm reads on the next postback, so their names
			' must match there.
			AddField("PostAction", "")
			AddField("CustomFieldKey", mlCustomFieldKey)
			AddField("RequestKey", mlRequestKey)
			AddField("SpecSheetKey", mlSpecSheetKey)
			If mbAddMode = False Then
				' For an existing sheet the field set key is posted back through this hidden
				' field; none is added here in add mode.
				AddField("FieldSetKey", mlFieldSetKey)
			End If
			If bEdit = False Then
				' Added when the user lacks the edit right.
				AddField("noprompt", 1)
			End If

			' Released after rendering; GetList does not use it.
			moCF = Nothing
			GetList()

		End Sub

		''' <summary>
		''' With a stored values key it loads those values; with only a field set key it loads that
		''' set's definition; when both are 0 nothing is loaded. For example, CustomFieldKey 0 and
		''' FieldSetKey 7 loads field set 7.
		''' </summary>
		Private Sub LoadCF()
			moCF.Session = s
			If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
				With moCF
					.ObjectFieldSetKey = mlCustomFieldKey
					If mlCustomFieldKey = 0 Then .FieldSetKey = mlFieldSetKey
					.GetData()
				End With
			End If
		End Sub

		''' <summary>
		''' Saves the posted custom field values. On success the resulting ObjectFieldSetKey is kept
		''' so Insert can store it; on failure the error text is appended, which makes ValidateForm
		''' fail.
		''' </summary>
		Private Sub UpdateCF()
			If moCF.UpdateFromForm(False, True) Then
				mlCustomFieldKey = moCF.ObjectFieldSetKey
			Else
				AppendError(moCF.ErrorString)
			End If
		End Sub

#End Region

#Region " Form Functions "

		''' <summary>
		''' mlRequestKey is left alone, so a cleared form still belongs to the same request.
		''' </summary>
		Private Sub ClearForm()
			mlSpecSheetKey = 0
			mlFieldSetKey = 0
			mlCustomFieldKey = 0
			msSubject = Nothing
			msDescription = Nothing
		End Sub

		Private Sub ReadForm()
			GetButton("Save", "CommandButton")
			' Calls ToString on the posted value, so the SpecSheetKey hidden field is expected in
			' every post.
			mlSpecSheetKey = u.OverrideBlank(Request.Form("SpecSheetKey").ToString, 0)
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
			mlRequestKey = u.OverrideBlank(Request.Form("RequestKey"), 0)
			mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0)
			mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
			' Request(...) looks the name up across the query string and form collections.
			msSubject = u.OverrideBlank(Request("Subject"), "")
			msDescription = u.OverrideBlank(Request("Description"), "")

		End Sub

		''' <summary>
		''' Custom field values are saved even when the subject is missing; any error recorded so
		''' far makes the result False.
		''' </summary>
		Private Function ValidateForm() As Boolean
			u.Required(msSubject, "A Subject is required")
			UpdateCF()
			If u.ErrorCount > 0 Then Return False
			Return True
		End Function

#End Region

#Region " CRUD Functions "

		Private Sub Cancel()

			Response.Redirect(msListingPage)

		End Sub

		''' <summary>
		''' Loads one sheet by key; if no row comes back the form is cleared and the data errors are
		''' shown.
		''' </summary>
		Private Sub GetData()

			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey)
			row = d.ExecuteDataRow("sptSpecSheetGet")

			If d.Populated Then
				mlSpecSheetKey = u.OverrideNull(row("SpecSheetKey"), 0)
				msEntity = u.OverrideNull(row("Entity"), "")
				mlRequestKey = u.OverrideNull(row("EntityKey"), 0)
				mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)
				mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
				msSubject = u.OverrideNull(row("Subject"), "")
				msDescription = u.OverrideNull(row("Description"), "")
			Else
				ClearForm()
				msErrors = d.ErrorsHTML
			End If

		End Sub

		''' <summary>
		''' Sends only subject and description; the custom field values were already saved by
		''' ValidateForm. A return value of 0 or more reloads the sheet, -1 adds a message, and
		''' other negatives add none.
		''' </summary>
		Private Sub Update()

			If Not ValidateForm() Then
				Exit Sub
			End If

			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, u.DBValue(mlSpecSheetKey))
			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			' The Text parameter size follows the description length.
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))
			d.AddParameter("@UserKey", s.UserKey)

			d.ExecNonQuery("sptSpecSheetUpdate")

			If d.ReturnValue >= 0 Then
				mbAddMode = False
				msStatus = "(Updated)"
				GetData()
			ElseIf d.ReturnValue = -1 Then
				u.ErrorAdd("This value could not be updated")
			End If

		End Sub

		Private Sub Insert()

			If Not ValidateForm() Then
				Exit Sub
			End If

			d.RemoveParameters()
			d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity)
			d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlRequestKey))
			d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
			d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))
			d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
			d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

			d.ExecNonQuery("sptSpecSheetInsert")

			If d.ErrorCount = 0 Then
				If d.ReturnValue >= 0 Then
					mlSpecSheetKey = d.GetParameterValue("@oIdentity")
					ViewState("SpecSheetKey") = mlSpecSheetKey
					mbAddMode = False
					msStatus = "(Added)"
					GetData()
				Else
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be added")
					End If
					mbAddMode = True
				End If
			End If

		End Sub

		''' <summary>
		''' Both deletes run in one transaction; an exception in either rolls it back. It commits
		''' and redirects only when no errors were recorded and the sheet delete returned 0 or more.
		''' </summary>
		Private Sub Delete()

			' first delete the custom fields entry 
			d.BeginTransaction()
			Try
				d.RemoveParameters()
				d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, mlCustomFieldKey)
				d.ExecNonQuery("spCF_tObjectFieldSetDelete")
			Catch
				d.RollbackTransaction()
				u.ErrorAdd("This value could not be deleted")
				Exit Sub
			End Try

			' then delete this record
			Try
				d.RemoveParameters()
				d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
				d.ExecNonQuery("sptSpecSheetDelete")
			Catch
				d.RollbackTransaction()
				u.ErrorAdd("This value could not be deleted")
				Exit Sub
			End Try

			If d.ErrorCount = 0 Then
				If d.ReturnValue >= 0 Then
					d.CommitTransaction()
					Response.Redirect(msListingPage)
				Else
					d.RollbackTransaction()
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be deleted")
					End If
					mbAddMode = False
				End If
			Else
				d.RollbackTransaction()
			End If


		End Sub

		''' <summary>
		''' Copies the chosen field set's name into the subject and loads its custom fields; nothing
		''' changes when the key is 0 or the set is not found.
		''' </summary>
		Private Sub GetSpecDef()
			If mlFieldSetKey > 0 Then
				d.RemoveParameters()
				d.AddParameter("@FieldSetKey", mlFieldSetKey)
				Dim row As DataRow = d.ExecuteDataRow("spCF_tFieldSetGet")
				If d.Populated Then
					msSubject = u.OverrideNull(row("FieldSetName"))
					LoadCF()
				End If
			End If
		End Sub

		Private Sub GetRequestDefInfo()
			' AddCloseScript is added when the request has no definition, and the lookup below
			' still runs.
			If mlRequestDefKey = 0 Then AddCloseScript()
			d.RemoveParameters()
			d.AddParameter("@RequestDefKey", mlRequestDefKey)
			Dim oRow As DataRow = d.ExecuteDataRow("sptRequestDefGet")
			If d.Populated Then miRequesterToProjectTeam = CInt(u.OverrideNull(oRow("RequesterToProjectTeam"), 0))
		End Sub

		''' <summary>
		''' Copies the whole request through ProjectRequest.copyRequest. Each returned error's
		''' message is reported; otherwise the new key becomes the current request, is kept in
		''' ViewState and reloaded, and the form clears for a new sheet.
		''' </summary>
		Private Sub CopyRequest()
			Dim oProjReq As New Project.ProjectRequest

			Dim oReq As New RemoteObjectRequest(s.CompanyKey, s.UserKey)
			oReq.clearParams()
			oReq.addParam("RequestKey", mlRequestKey)

			Dim oResp As ASObject = oProjReq.copyRequest(oReq)
			If oResp.ContainsKey("errors") Then
				For Each oError As ASObject In oResp("errors")
					u.ErrorAdd(oError("message"))
				Next
			Else
				mlRequestKey = CLng(oResp("key"))
				ViewState("RequestKey") = mlRequestKey
				GetRequestData()
				ClearForm()
				mbAddMode = True
				msStatus = "(Copied)"
			End If
		End Sub

		' the problem with the way the data is structured is that when loading the custom fields, each control
		' expects to receive an XML string in the following format: "<ff><c1></c1><c2></c2></ff>" so that the
		' field names can be parsed. This is fine when there is data, but when the there is no data, the content
		' is just "<ff>" so you can't execute the XML functions. This is a temporary fix to ensure the length
		' is long enough, but needs to be better later down the road.
		Protected Function CheckLength(ByVal sContent As String)
			' Empty content becomes Nothing; any other content is returned unchanged.
			If sContent.Length = 0 Then
				Return Nothing
			Else
				Return sContent
			End If
		End Function

#End Region

#Region " Spec Sheet List "
		''' <summary>
		''' Builds two columns: an edit icon linking back here, with the RequestKey and SpecSheetKey
		''' values matched by position across the pipe-separated lists, and the subject. The grid is
		''' then bound to all sheets of this entity and request.
		''' </summary>
		Private Sub GetList()

			' add item
			Dim oItem As DataItem
			oItem = New DataItem
			With oItem
				.Width = 20
				.Image = "icon_edit.gif"
				.TargetURL = "request_spec.aspx"
				.QueryStringIDs = "RequestKey|SpecSheetKey"
				.QueryStringVals = mlRequestKey & "|[SpecSheetKey]"
			End With
			PageList.DataItem = oItem

			oItem = New DataItem
			With oItem
				.Width = 420
				.DataField = "Subject"
				.HeaderText = "Specifications"
			End With
			PageList.DataItem = oItem
			oItem = Nothing

			d.RemoveParameters()
			d.AddParameter("@Entity", msEntity)
			d.AddParameter("@EntityKey", mlRequestKey)
			PageList.DataSource = d.ExecuteDataView("sptSpecSheetGetList")
			PageList.DataBind()
			tblDetail.Visible = d.Populated

		End Sub
#End Region

#Region " Custom Fields "
		''' <summary>
		''' Lists the company's field sets for the "Spec" entity, keeps only rows with Active = 1,
		''' and returns a drop-down with a prompt entry and the current field set selected.
		''' </summary>
		Protected Function SpecDefDD() As String
			Dim dv As DataView

			d.RemoveParameters()
			d.AddParameter("@OwnerEntityKey", s.CompanyKey)
			d.AddParameter("@AssociatedEntity", "Spec")
			dv = d.ExecuteDataView("spCF_tFieldSetGetList")
			dv.RowFilter = "Active = 1"

			Return u.DDSetSelected(u.DDBuildDropDown(dv, "FieldSetName", "FieldSetKey", "Select a Type of Specification Sheet", ""), mlFieldSetKey)
		End Function
#End Region


#Region " Approval Related Code "

		''' <summary>
		''' When the request is not found, the fields keep their previous values.
		''' </summary>
		Private Sub GetRequestData()
			d.RemoveParameters()
			d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey)
			row = d.ExecuteDataRow("sptRequestGet")

			If d.Populated Then

				miStatus = CShort(u.OverrideNull(row("Status"), 0))
				miCancelled = CShort(u.OverrideNull(row("Cancelled"), 0))
				msClientID = u.OverrideNull(row("CustomerID"))
				msRequestID = u.OverrideNull(row("RequestID"))
				mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
				mlClientKey = u.OverrideNull(row("ClientKey"), 0)
				mlEnteredByKey = u.OverrideNull(row("EnteredByKey"), 0)
			End If
		End Sub

		''' <summary>
		''' Cancels the approval process, then builds the display name as RequestID and Subject
		''' joined by an underscore. For example, "R100" and "Pump" give "R100_Pump", and an empty
		''' subject leaves "R100". The status is written back as 1 with Cancelled set before users
		''' are notified.
		''' </summary>
		Private Sub CancelApproval()
			Dim oAP As New ApprovalProcess

			oAP.Cancel("ProjectRequest", mlRequestKey)
			oAP.ApprovalMessage = "This project request has been cancelled and no longer requires your review or approval"
			oAP.NotifyMessage = "This has been sent to notify you that the following project request has been cancelled"

			' populate the display name
			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			Dim nrow As DataRow = d.ExecuteDataRow("sptRequestGet")

			Dim sReq As String = u.OverrideNull(nrow("RequestID"), "")

			If u.OverrideNull(nrow("Subject"), "") <> "" Then
				sReq = sReq & "_" & u.OverrideNull(nrow("Subject"))
			End If
			oAP.ProjDisplayName = sReq
			oAP.SubjectSuffix = "has been cancelled"
			oAP.SubjectNotifySuffix = "has been cancelled"

			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			d.AddParameter("@UserKey", s.UserKey)
			d.AddParameter("@Status", 1)
			d.AddParameter("@Cancelled", 1)
			d.ExecNonQuery("sptRequestUpdateStatus")

			oAP.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)
			row = Nothing
			oAP = Nothing

			msStatus = "(Request Cancelled)"
			miStatus = 1
			miCancelled = 1
		End Sub

		''' <summary>
		''' Starts the process from the request definition, then relies on ResendForApproval for the
		''' notification and the status write.
		''' </summary>
		Private Sub SendForApproval()
			Dim oAP As New ApprovalProcess

			oAP.ApprovalMessage = "This project request has been sent to you for your review and approval"
			oAP.NotifyMessage = "This has been sent to notify you of the following project request"

			msSubjectSufx = "has been submitted"
			oAP.SendForApprovalFromDef("ProjectRequest", _
																 mlRequestDefKey, _
																 "ProjectRequest", _
																 CStr(mlRequestKey), _
																 s.UserKey)
			ResendForApproval()
			oAP = Nothing
			msStatus = "(Sent for Approval)"
			miStatus = 2
		End Sub

		''' <summary>
		''' Restarts the process, names the request as in CancelApproval and notifies the current
		''' users. The stored status is 4 when the process is complete and NotifyEmail validates,
		''' and 2 when it is not complete. The page's own status is set to 2 in every case.
		''' </summary>
		Private Sub ResendForApproval()
			Dim oCF As New GALTEVIO.Framework.Controls.CustomFields
			Dim nrow As DataRow
			Dim oAP As New ApprovalProcess
			oCF.Session = s

			oAP.ApprovalMessage = "This project request has been sent to you for your review and approval"
			oAP.NotifyMessage = "This has been sent to notify you of the following project request"

			If msSubjectSufx = "" Then msSubjectSufx = "has been re-submitted"

			oAP.ResendForApproval("ProjectRequest", mlRequestKey)

			' populate the display name
			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			nrow = d.ExecuteDataRow("sptRequestGet")

			Dim sReq As String = u.OverrideNull(nrow("RequestID"), "")

			If u.OverrideNull(nrow("Subject"), "") <> "" Then
				sReq = sReq & "_" & u.OverrideNull(nrow("Subject"))
			End If
			oAP.ProjDisplayName = sReq
			oAP.SubjectSuffix = msSubjectSufx
			oAP.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

			' look at the new current step - if action is status, then set up next step
			If Not IsNothing(oAP.CurrentStep) Then
				If oAP.CurrentStep.Item("Action") = 3 Then
					oAP.SetupNextStep(s)
				End If
			End If

			Dim oM As New SMTP(s)

			' update the status depending on whether the process is complete
			If oAP.ProcessComplete("ProjectRequest", mlRequestKey) = True Then
				' When the process is complete but the address fails validation, the stored status
				' is not changed here.
				If u.ValidateEMail(nrow("NotifyEmail"), "") = True Then
					d.RemoveParameters()
					d.AddParameter("@RequestKey", mlRequestKey)
					d.AddParameter("@UserKey", s.UserKey)
					d.AddParameter("@Status", 4)
					d.ExecNonQuery("sptRequestUpdateStatus")
				End If
			Else
				d.RemoveParameters()
				d.AddParameter("@RequestKey", mlRequestKey)
				d.AddParameter("@UserKey", s.UserKey)
				d.AddParameter("@Status", 2)
				d.ExecNonQuery("sptRequestUpdateStatus")
			End If

			nrow = Nothing
			row = Nothing
			oCF = Nothing
			oAP = Nothing
			msStatus = "(Sent for Approval)"
			miStatus = 2

		End Sub

#End Region

	End Class

End Namespace
