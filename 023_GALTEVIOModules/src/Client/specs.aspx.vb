' Edits project specification sheets, each tied to a project and to a field set whose custom field
' values are kept in moCF. On first load the form is either cleared for a new sheet or filled
' through GetData and LoadCF. On postback, ReadForm restores the keys and add mode from hidden
' fields and LoadCF rebuilds the custom fields. The command button then selects insert, update,
' delete, cancel, type selection or report printing. ValidateForm writes the custom fields through
' UpdateCF before an insert or update, so the custom field key is known when the sheet row is
' saved. Rendering then adds buttons, tabs and hidden fields, renders moCF, and releases it.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Controls

Namespace Client
Partial Class specs
	Inherits GALTEVIO.Framework.ReportPage

	Protected mlSpecSheetKey As Long
	Protected msEntity As String = "Project"
	Protected mlFieldSetKey As Long = 0
	Protected mlCustomFieldKey As Long = 0
	Protected msSubject As String
	Protected msDescription As String
	Protected msClientID As String
	Protected msRequestID As String
	Protected mlRequestDefKey As Long
	Protected miStatus As Short
	Protected msCustomFields As String = "&nbsp;"
	Protected msSpecSheetDefName As String

	Dim moCF As New GALTEVIO.Framework.Controls.CustomFields

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	End Sub

	'----------------------------------------------------------------
	'																Init
	'----------------------------------------------------------------
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	'----------------------------------------------------------------
	'																Page_Load
	'----------------------------------------------------------------
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		ClientVendorAllowed = True
		InitPage("client_projectspecs")
		moCF.Session = s

		' Both branches call SetProject; only the postback branch also calls GetButton("GO").
		If IsPostBack And mlSpecSheetKey = 0 Then
			'Need to do this or type variables don't retain
			SetProject()
			GetButton("GO")
		Else
			SetProject()
		End If

		LoadProjectHeader("spec", False, "pages/project/Specifications.htm")

		' Taken from the query string on every request; on postback ReadForm replaces it with the
		' hidden field, so a key assigned by Insert survives even though the URL does not carry
		' it.
		mlSpecSheetKey = u.OverrideBlank(QS("SpecSheetKey"))
		If Not IsPostBack Then
			If mlSpecSheetKey = 0 Then
				ClearForm()
				mbAddMode = True
			Else
				GetData()
				LoadCF()
				mbAddMode = False
			End If
		Else
			GetButton("Save")
			ReadForm()
			msListingPage = u.BuildLink("specs.aspx", "ProjectKey=" & glProjectKey)
			LoadCF()
			Select Case msCommandButton
				Case "Save"
					' Saving needs the client_editprojectspecs right; the AddMode hidden field
					' read by ReadForm decides between insert and update.
					If Not s.Right("client_editprojectspecs") Then
						u.ErrorAdd("You do not have rights to edit specifications")
					ElseIf mbAddMode Then
						Insert()
					Else
						Update()
					End If
				Case "New"
					ClearForm()
					' Replacing moCF discards the fields LoadCF loaded above, so the new form
					' renders empty custom fields.
					moCF = New GALTEVIO.Framework.Controls.CustomFields
					moCF.Session = s
					mbAddMode = True
				Case "Cancel"
					Cancel()
				Case "Delete"
					If s.Right("client_editprojectspecs") Then
						Delete()
					Else
						u.ErrorAdd("You do not have rights to edit specifications")
					End If
				Case "GetSpecDef"
					GetSpecDef()
				' Same as New, except moCF keeps whatever LoadCF loaded.
				Case "GO"
					ClearForm()
					mbAddMode = True
				Case "PrintAll"
						' PrintAll passes only the project, while PrintOne also passes the current
						' sheet key.
						AddParam("ProjectKey", glProjectKey)
					RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectSpecSheet, True)
				Case "PrintOne"
						AddParam("ProjectKey", glProjectKey)
						AddParam("SpecSheetKey", mlSpecSheetKey)
						RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectSpecSheet, True)
				Case "Refresh"
			End Select
		End If

		If s.Right("client_editprojectspecs") Then
			With ctlFormButtons
				' Save and Cancel appear only once a specification type (field set) has been
				' chosen.
				If mlFieldSetKey > 0 Then
					.AddButton(" Save ")
					.AddButton("Cancel")
				End If
				.StatusMsg = msStatus
			End With
			AddSecondButton()
		End If

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
			.AddCrumb("Specifications")
			If mlSpecSheetKey > 0 Then
					.AddAction("Print This Specification", "Submit('PrintOne');", "#")
			End If
			.AddAction("Print All Specifications", "Submit('PrintAll');", "#")
		End With
		If mbAddMode Then
			SetFocus("FieldSetKey")
		Else
			SetFocus("Subject")
		End If

		' Rendering must happen before moCF is released below.
		msCustomFields = moCF.RenderForInput
		AddField("CustomFieldKey", mlCustomFieldKey.ToString)
		AddField("SpecSheetKey", mlSpecSheetKey.ToString)
		AddField("ProjectKey", glProjectKey.ToString)
		AddField("AddMode", mbAddMode.ToString)
		' In add mode the focused FieldSetKey input supplies this value, so the hidden field is
		' added only for existing sheets.
		If Not mbAddMode Then AddField("FieldSetKey", mlFieldSetKey.ToString)
		'Prevent memory leaks
		moCF = Nothing
	End Sub

	''' <summary>
	''' Does nothing until either a stored custom field record or a chosen field set exists. A
	''' stored key loads saved values. With key 0 and field set 7, ObjectFieldSetKey is 0 and
	''' FieldSetKey is 7, so GetData works from the field set instead.
	''' </summary>
	Private Sub LoadCF()
		'New Custom Fields created at time of save
		If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
			With moCF
				.Session = s
				.ObjectFieldSetKey = mlCustomFieldKey
				If mlCustomFieldKey = 0 Then
					.FieldSetKey = mlFieldSetKey
				End If
				.GetData()
			End With
		End If
	End Sub

	Private Sub UpdateCF()
		If moCF.UpdateFromForm Then
			mlCustomFieldKey = moCF.ObjectFieldSetKey
		Else
			AppendError(moCF.ErrorString)
		End If
	End Sub

	'----------------------------------------------------------------
	'																ClearForm
	'----------------------------------------------------------------
	Private Sub ClearForm()

		'General
		mlSpecSheetKey = 0
		' msEntity and glProjectKey are left alone, so a cleared form still belongs to the current
		' project.
		mlFieldSetKey = 0
		mlCustomFieldKey = 0
		msSubject = Nothing
		msDescription = Nothing
	End Sub

	'----------------------------------------------------------------
	'																ReadForm
	'----------------------------------------------------------------
	Private Sub ReadForm()
		GetButton("Save")
		mlSpecSheetKey = u.OverrideBlank(Request.Form("SpecSheetKey").ToString)
		' Reads back the "True"/"False" text written by mbAddMode.ToString during rendering.
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"))
		mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"))
		mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"))
		' The Request indexer searches the query string and form collections, so these values can
		' come from either.
		msSubject = u.OverrideBlank([Request]("Subject"))
		msDescription = u.OverrideBlank([Request]("Description"))
	End Sub

	'----------------------------------------------------------------
	'																ValidateForm
	'----------------------------------------------------------------
	Private Function ValidateForm() As Boolean

		'Standard Validation
		u.Required(msSubject, "A Subject is required")

		' Runs before the error count check, so moCF.UpdateFromForm is called even when the
		' subject check has already failed.
		UpdateCF()

		'End Validation
		If u.ErrorCount > 0 Then
			Return False
		End If
		Return True
	End Function

	'----------------------------------------------------------------
	'																Cancel
	'----------------------------------------------------------------
	Private Sub Cancel()
		' Reloading from the database discards the posted edits for the current sheet key.
		GetData()
	End Sub

	'----------------------------------------------------------------
	'																GetData
	'----------------------------------------------------------------
	Private Sub GetData()
		d.RemoveParameters()
		d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey)
		' A missing row clears the form and shows the data errors; a found row also resets
		' glProjectKey from EntityKey.
		row = d.ExecuteDataRow("sptSpecSheetGet")
		If d.Populated Then
			mlSpecSheetKey = u.OverrideNull(row("SpecSheetKey"), 0)
			msEntity = u.OverrideNull(row("Entity"), "")
			glProjectKey = u.OverrideNull(row("EntityKey"), 0)
			mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
			msSubject = u.OverrideNull(row("Subject"), "")
			msDescription = u.OverrideNull(row("Description"), "")
		Else
			ClearForm()
			msErrors = d.ErrorsHTML
		End If
	End Sub

	'----------------------------------------------------------------
	'																Update
	'----------------------------------------------------------------
	Private Sub Update()
		If ValidateForm() Then
			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, u.DBValue(mlSpecSheetKey))
			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))
			d.AddParameter("@UserKey", s.UserKey)
			d.ExecNonQuery("sptSpecSheetUpdate")
			' Only -1 produces a message; other negative return values leave the form unchanged
			' without one.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be updated")
				End If
			Else
				'-- update successful
				mbAddMode = False
				msStatus = "(Updated)"
				Dim row As DataRow
				row = f.GetProjectRow(glProjectKey)
				f.LogEvent(s.CompanyKey, s.UserKey, "Project", glProjectKey, "Specification Updated", glProjectKey, msSubject & " Specification was updated", row("ProjectNumber"), "")
				' Reloads the stored values and signals projectSpecs so other views can refresh.
				GetData()
			AddRaiseEventScript("projectSpecs")
			End If
		End If

	End Sub

	'----------------------------------------------------------------
	'																Insert
	'----------------------------------------------------------------
	Private Sub Insert()

		If ValidateForm() Then
			d.RemoveParameters()
			d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity)
			d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(glProjectKey))
			d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
			' Holds the key captured by UpdateCF during ValidateForm, which is 0 when custom field
			' updating did not succeed.
			d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))
			d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
			' The new sheet key comes back through this output parameter.
			d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptSpecSheetInsert")
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be added")
					End If
					' Staying in add mode makes the next Save try an insert again.
					mbAddMode = True
				Else
					mlSpecSheetKey = d.GetParameterValue("@oIdentity")
					' Also kept in ViewState alongside the AddMode and SpecSheetKey hidden fields.
					ViewState("SpecSheetKey") = mlSpecSheetKey
					mbAddMode = False
					Dim row As DataRow
					row = f.GetProjectRow(glProjectKey)
					f.LogEvent(s.CompanyKey, s.UserKey, "Project", glProjectKey, "Specification Added", glProjectKey, msSubject & " Specification was add to project", row("ProjectNumber"), "")
					msStatus = "(Added)"
					GetData()
					AddRaiseEventScript("projectSpecs")
				End If
			End If
		End If
	End Sub


	'----------------------------------------------------------------
	'																Delete
	'----------------------------------------------------------------
	Private Sub Delete()

		' The custom field set and the sheet are removed in one transaction, custom fields first.
		d.BeginTransaction()
		Try
			d.RemoveParameters()
			d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, mlCustomFieldKey)
			d.ExecNonQuery("spCF_tObjectFieldSetDelete")
		Catch
			' A failure here rolls back and leaves the sheet in edit mode.
			d.RollbackTransaction()
			u.ErrorAdd("This value could not be deleted")
			mbAddMode = False
			Exit Sub
		End Try

		Try 'If this was added as part of a request and being deleted thru a workflow, might not have anything else to delete.
			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
			d.ExecNonQuery("sptSpecSheetDelete")
		Catch
			d.RollbackTransaction()
		End Try

		' The commit happens only with no data errors and a non-negative return value; after it,
		' the change is logged, projectSpecs is raised and the window closes.
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				d.RollbackTransaction()
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be deleted")
				End If
				mbAddMode = False
			Else
				d.CommitTransaction()
				'-- delete successful
				Dim row As DataRow
				row = f.GetProjectRow(glProjectKey)
				f.LogEvent(s.CompanyKey, s.UserKey, "Project", glProjectKey, "Specification Deleted", glProjectKey, msSubject & " Specification was deleted", row("ProjectNumber"), "")
				AddRaiseEventScript("projectSpecs")
				AddCloseScript()
			End If
		End If
	End Sub

	''' <summary>
	''' Runs for the GetSpecDef command; with no field set chosen it changes nothing.
	''' </summary>
	Private Sub GetSpecDef()
		Dim row As DataRow

		If mlFieldSetKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@FieldSetKey", mlFieldSetKey)
			row = d.ExecuteDataRow("spCF_tFieldSetGet")
			If d.Populated Then
				'Normally, would also set the CustomFieldKey but in this Specification scenario, we need it to remain the default value of 0 so that a new Custom Field value is created when the record is Saved
				msSubject = u.OverrideNull(row("FieldSetName"))
				LoadCF()
			End If
		End If
	End Sub


	''' <summary>
	''' Turns an empty string into Nothing and returns any other text unchanged; sContent must not
	''' be Nothing, since its Length is read.
	''' </summary>
	Protected Function CheckLength(ByVal sContent As String) As Object
		If sContent.Length = 0 Then
			Return Nothing
		Else
			Return sContent
		End If
	End Function

	''' <summary>
	''' Lists the company's active field sets for the "Spec" entity, starts with a prompt option
	''' whose value is empty, and selects the option matching the current field set key.
	''' </summary>
	Protected Function SpecDefDD() As String
		d.RemoveParameters()
		d.AddParameter("@OwnerEntityKey", s.CompanyKey)
		d.AddParameter("@AssociatedEntity", "Spec")
		d.AddParameter("@Active", 1)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey", "Select a Type of Specification Sheet", ""), CStr(mlFieldSetKey))
	End Function

End Class
End Namespace
