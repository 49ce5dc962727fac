' Drives one step of the new-request wizard, where each step shows one spec sheet of the request
' and lets the user fill in that sheet's custom fields. Page_Load reads the request key and step
' position, then loads the request header (GetRequestInfo), the spec sheet at that position
' (GetData) and its custom fields (LoadCF), in that order, because LoadCF depends on the keys
' GetData sets. On postback it also saves the posted field values (UpdateCF). If no errors were
' recorded, it redirects to the next or previous step, or out to the finish, charge-code or detail
' page.
Namespace Requests
Public Class add_request_spec
	Inherits GALTEVIO.Framework.Page

	' url parameters
	Protected mlRequestKey As Long
	Protected mlRequestDefKey As Long
	Protected mlCompanyKey As Long
	Protected mlCustomFieldKey As Long
	Protected mlSpecSheetKey As Long
	Private mlFieldSetKey As Long

	Private moCF As New GALTEVIO.Framework.Controls.CustomFields
	Protected msRequestID As String
	Protected msCustomFields As String

	' the main data
	Protected msRequestName As String
	Protected msStepName As String
	Protected msSpecName As String
	Protected msDescription As String
	Protected mlStepCount As Long
	Protected mlDisplayOrder As Long
	Protected mlStepNumber As Long
	Protected msEntity As String = "ProjectRequest"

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
		InitPage("client_pradd|pr_addrequests", "")

		moCF.Session = s

		' The query string is read on every load, but on postback the values are read again from
		' the hidden fields written by AddField at the end of Page_Load, and those take
		' precedence.
		mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
		mlDisplayOrder = u.OverrideBlank(QS("DisplayOrder"))
		mlStepNumber = mlDisplayOrder + 1

		If Not IsPostBack Then
			mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
			mlDisplayOrder = u.OverrideBlank(QS("DisplayOrder"))
			mlStepNumber = mlDisplayOrder + 1

			GetRequestInfo()
			GetData()
			LoadCF()
		Else
			mlRequestKey = u.OverrideBlank(Request.Form("RequestKey"), 0, "")
			mlDisplayOrder = u.OverrideBlank(Request.Form("DisplayOrder"))
			mlStepNumber = mlDisplayOrder + 1

			GetRequestInfo()
			GetData()
			LoadCF()
			UpdateCF()

			GetButton("Next")

			' The VB operator precedence in the redirects below matters: + binds tighter than &,
			' so "DisplayOrder=" & mlDisplayOrder + 1 with DisplayOrder 2 yields "DisplayOrder=3".
			Select Case msCommandButton
				Case "Next"
					If u.ErrorCount = 0 Then
						' mlStepCount is one more than the stored StepCount. With a stored count
						' of 3, mlStepCount is 4 and step 3 is the last, so Next from step 3 goes
						' to the finish page.
						If mlDisplayOrder = mlStepCount - 1 Then
							Response.Redirect(u.BuildLink("add_request_finish.aspx", "RequestKey=" & mlRequestKey))
						Else
							Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=" & mlDisplayOrder + 1))
						End If
					End If
				Case "Back"
					If u.ErrorCount = 0 Then
						' Step 1 is the first spec step, so Back leaves the spec pages. It goes to
						' charge codes when the company has that customization, otherwise to the
						' request detail page.
						If mlDisplayOrder = 1 Then
							If s.HasCustomization("chargecodes") Then
								Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))

							Else
								Response.Redirect(u.BuildLink("add_request_detail.aspx", "RequestKey=" & mlRequestKey & "&PRData=1"))
							End If
						Else
							Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=" & mlDisplayOrder - 1))
						End If
					End If

			End Select


		End If

		With ctlFormTabs
			.Theme = mlTheme
			If s.ClientVendorLogin Then
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
			Else
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
			End If
			.AddCrumb("New Request (" & msRequestName & ")")
		End With

		With ctlFormButtons
			.AddButton(" Back ")
			.AddButton(" Next ")
		End With
		AddSecondButton()
		AddField("RequestKey", mlRequestKey)
		AddField("DisplayOrder", mlDisplayOrder)

		msCustomFields = moCF.RenderForInput
		' The control is released once its HTML has been captured in msCustomFields.
		moCF = Nothing

	End Sub

	Private Sub GetData()
		Dim orow As DataRow


		' d is shared across queries, so parameters left from an earlier call must be cleared
		' first.
		d.RemoveParameters()
		d.AddParameter("@Entity", "ProjectRequest")
		d.AddParameter("@EntityKey", mlRequestKey)
		d.AddParameter("@DisplayOrder", mlDisplayOrder)
		orow = d.ExecuteDataRow("sptSpecSheetGetByOrder")
		If d.Populated Then
			msSpecName = u.OverrideNull(orow.Item("Subject"))
			' Line breaks are turned into <BR> tags so the description keeps its lines when shown
			' as HTML.
			msDescription = Replace(u.OverrideNull(orow.Item("Description")), vbCrLf, "<BR>")
			mlCustomFieldKey = u.OverrideNull(orow.Item("CustomFieldKey"), 0)
			mlFieldSetKey = u.OverrideNull(orow.Item("FieldSetKey"), 0)
			' This overwrites the position read from the request with the stored value, so the
			' buttons and hidden field use the sheet's own order.
			mlDisplayOrder = u.OverrideBlank(orow.Item("DisplayOrder"), 0, "")
		End If
	End Sub

	Private Sub GetRequestInfo()

		Dim orow As DataRow

		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)

		orow = d.ExecuteDataRow("sptRequestGet")
		' Response.Redirect ends the response by default, so the row reads below are not reached
		' for an unknown request.
		If orow Is Nothing Then Response.Redirect("request.aspx")

		msRequestID = u.OverrideNull(orow.Item("RequestID"))
		mlRequestDefKey = u.OverrideNull(orow.Item("RequestDefKey"), 0)
		mlStepCount = u.OverrideNull(orow.Item("StepCount"), 0) + 1
		msRequestName = u.OverrideNull(orow.Item("RequestName"))
	End Sub

	Private Sub LoadCF()
		moCF.Session = s
		moCF.LabelWidth = 150
		moCF.InputWidth = 350
		moCF.AddTableTags = True

		' A spec sheet's own field-set instance takes precedence. The definition's FieldSetKey is
		' used only when the sheet has no CustomFieldKey yet.
		If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
			With moCF
				.ObjectFieldSetKey = mlCustomFieldKey
				If mlCustomFieldKey = 0 Then .FieldSetKey = mlFieldSetKey
				.GetData()
			End With
		End If
	End Sub

	Private Sub UpdateCF()
		If moCF.UpdateFromForm() Then
			' A successful save may create the instance, so its key is copied back.
			mlCustomFieldKey = moCF.ObjectFieldSetKey
		Else
			AppendError(moCF.ErrorString)
		End If

	End Sub

End Class
End Namespace
