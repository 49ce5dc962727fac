' Edits one spec sheet attached to a lead, combining a subject and description with custom field
' values held by a CustomFields control. A first request either loads the sheet named by
' SpecSheetKey or starts empty in add mode. A postback re-reads the keys and mode from hidden
' fields, reloads the custom fields, then acts on the command button: insert, update, delete,
' clear, fill from a field-set definition, or save then print. The keys and the add-mode flag are
' written back as hidden fields at the end of Page_Load, so every postback depends on that round
' trip. Saving validates first, and validation also saves the custom field values.
Imports GALTEVIO.Framework.Controls

Namespace ContactManagement
Partial Class opp_spec
	Inherits GALTEVIO.Framework.ReportPage

	Protected mlSpecSheetKey As Long
	Protected msEntity As String = "Lead"
	Protected mlLeadKey As Long
	''' <summary>
	''' Field-set definition chosen for a new sheet. It decides which custom fields appear until
	''' values are saved.
	''' </summary>
	Protected mlFieldSetKey As Long = 0
	''' <summary>
	''' Key of the saved custom field values (the control's ObjectFieldSetKey). It stays 0 until
	''' UpdateCF first saves them.
	''' </summary>
	Protected mlCustomFieldKey As Long = 0
	Protected msSubject As String
	Protected msDescription As String

	Protected msClientID As String
	Protected msRequestID As String
	Protected mlRequestDefKey As Long

	Protected miStatus As Short
	Protected mlContactCompanyKey As Long

	''' <summary>
	''' Shared by LoadCF, UpdateCF and the final rendering within one request, then released at the
	''' end of Page_Load.
	''' </summary>
	Dim moCF As New GALTEVIO.Framework.Controls.CustomFields
	Protected msCustomFields As String = "&nbsp;"

	Protected msSpecSheetDefName As String

	Protected bShowHeader As Boolean

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer - Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("prjviewspecs")
		moCF.Session = s

		mlContactCompanyKey = u.OverrideBlank(QS("ContactCompanyKey"), 0, "")
		mlLeadKey = u.OverrideBlank(QS("LeadKey"), 0, "")
		mlSpecSheetKey = u.OverrideBlank(QS("SpecSheetKey"), 0, "")
		' The header is shown unless ShowHeader is explicitly posted false.
		bShowHeader = u.OverrideBlank(QS("ShowHeader"), True, "")
		Header1.Visible = bShowHeader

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
			ReadForm()
			msListingPage = u.BuildLink("opp_spec.aspx", "LeadKey=" & mlLeadKey)

			' Loaded before the command runs, so validation and saving act on the field set
			' matching the posted keys.
			LoadCF()

			Select Case msCommandButton
				Case "Save"
					If mbAddMode Then
						Insert()
					Else
						Update()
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

				' Saves first so the report reads current data, then runs the lead spec sheet
				' report for this lead.
				Case "Print"
					If mbAddMode Then
						Insert()
					Else
						Update()
					End If

					AddParam("LeadKey", mlLeadKey)

					RunReport("rptSpecSheet_Lead")

				' Any other command value, including one not handled above, is treated as an
				' update, so it still validates and saves.
				Case Else
					Update()
			End Select

		End If

		With Me.ctlFormButtons
			.AddStandardButtons(mbAddMode)
			.StatusMsg = msStatus
		End With

		AddSecondButton()

		With Me.ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Contacts
			.AddCrumb("Edit Opportunity")
			.AddAction("Print", "Submit('Print');", "#")
		End With

		If mbAddMode Then
			SetFocus("FieldSetKey")
		Else
			SetFocus("Subject")
		End If

		' Rendered after the command ran, so the inputs show the values just loaded, saved or
		' pulled from a definition.
		msCustomFields = moCF.RenderForInput()

		AddField("AddMode", mbAddMode)
		AddField("PostAction")

		AddField("CustomFieldKey", mlCustomFieldKey)
		AddField("SpecSheetKey", mlSpecSheetKey)
		AddField("LeadKey", mlLeadKey)
		AddField("ContactCompanyKey", mlContactCompanyKey)
		AddField("ShowHeader", bShowHeader)

		' In add mode, a visible FieldSetKey field (focused above) supplies this value, so no
		' hidden field of the same name is added.
		If Not mbAddMode Then
			AddField("FieldSetKey", mlFieldSetKey)
		End If

		moCF = Nothing

	End Sub

	Private Sub LoadCF()
		' Does nothing until either key is known. Saved values (CustomFieldKey) take precedence,
		' and FieldSetKey is used only when nothing has been saved yet.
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
		' On success, keeps the key of the saved value set so Insert can store it with the sheet.
		If moCF.UpdateFromForm(, True) Then
			mlCustomFieldKey = moCF.ObjectFieldSetKey
		Else
			AppendError(moCF.ErrorString)
		End If
	End Sub

	Private Sub ClearForm()
		mlSpecSheetKey = 0
		mlFieldSetKey = 0
		mlCustomFieldKey = 0
		msSubject = Nothing
		msDescription = Nothing
	End Sub

	Private Sub ReadForm()
		GetButton("Save", "CommandButton")

		mlSpecSheetKey = u.OverrideBlank(Request.Form("SpecSheetKey").ToString, 0, "")
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlLeadKey = u.OverrideBlank(Request.Form("LeadKey"), 0, "")
		mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0, "")
		mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")

		msSubject = u.OverrideBlank(Request.Item("Subject"), "")
		msDescription = u.OverrideBlank(Request.Item("Description"), "")

	End Sub

	Private Function ValidateForm() As Boolean
		' Custom field values are saved here, before the sheet itself. Errors from both steps
		' count toward u.ErrorCount.
		u.Required(msSubject, "A Subject is required")

		UpdateCF()

		If u.ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If

	End Function

	Private Sub Cancel()
		ClearForm()
		mbAddMode = True
	End Sub

	Private Sub GetData()
		Dim row As DataRow

		d.RemoveParameters()
		d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey)

		row = d.ExecuteDataRow("sptSpecSheetGet")

		' When no row comes back, the form is cleared and the data errors are shown instead.
		If d.Populated Then
			mlSpecSheetKey = u.OverrideNull(row("SpecSheetKey"), 0)
			msEntity = u.OverrideNull(row("Entity"), "")
			mlLeadKey = u.OverrideNull(row("EntityKey"), 0)
			mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
			msSubject = u.OverrideNull(row("Subject"), "")
			msDescription = u.OverrideNull(row("Description"), "")

		Else
			ClearForm()

			msErrors = d.ErrorsHTML
		End If

	End Sub

	Private Sub Update()
		If ValidateForm() Then
			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, u.DBValue(mlSpecSheetKey))

			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			' The description is passed as Text, sized to its own length.
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))

			d.AddParameter("@UserKey", s.UserKey)

			d.ExecNonQuery("sptSpecSheetUpdate")

			' A negative return value means failure, and only -1 gets a message. On success,
			' GetData reloads the stored values for display.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be updated")
				End If
			Else
				mbAddMode = False
				msStatus = "(Updated)"
				GetData()

				AddRaiseEventScript("leadSpecs")

			End If
		End If
	End Sub

	Private Sub Insert()
		If ValidateForm() Then
			d.RemoveParameters()
			d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity)
			d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlLeadKey))
			d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
			d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))

			d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
			d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription))

			d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)

			' The output parameter returns the new sheet's key, read back below.
			d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

			d.ExecNonQuery("sptSpecSheetInsert")

			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be added")
					End If
					mbAddMode = True
				Else
					mlSpecSheetKey = d.GetParameterValue("@oIdentity")
					ViewState.Item("SpecSheetKey") = mlSpecSheetKey

					mbAddMode = False
					msStatus = "(Added)"
					GetData()

					AddRaiseEventScript("leadSpecs")

				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Deletes the custom field values and then the sheet inside one transaction. An exception at
	''' either step rolls back and stops. A negative return value from the sheet delete also rolls
	''' back. Only full success commits, raises the leadSpecs event script and adds the close
	''' script.
	''' </summary>
	Private Sub Delete()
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
			If d.ReturnValue < 0 Then
				d.RollbackTransaction()
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be deleted")
				End If
				mbAddMode = False
			Else
				d.CommitTransaction()
				AddRaiseEventScript("leadSpecs")
				AddCloseScript()
			End If

		Else
			d.RollbackTransaction()
		End If
	End Sub

	''' <summary>
	''' With a definition selected, the subject is prefilled from the field set's name and the
	''' custom fields are reloaded from that definition. With none selected (0), nothing changes.
	''' </summary>
	Private Sub GetSpecDef()

		If mlFieldSetKey > 0 Then
			Dim row As DataRow

			d.RemoveParameters()
			d.AddParameter("@FieldSetKey", mlFieldSetKey)

			row = d.ExecuteDataRow("spCF_tFieldSetGet")

			If d.Populated Then
				msSubject = u.OverrideNull(row("FieldSetName"))

				LoadCF()

			End If

		End If

	End Sub

	''' <summary>
	''' Turns an empty string into Nothing, so callers get a null value instead of an empty one.
	''' </summary>
	Protected Function CheckLength(ByVal sContent As String) As Object
		If sContent.Length = 0 Then
			Return Nothing

		Else
			Return sContent

		End If
	End Function

	''' <summary>
	''' Lists the active field sets owned by the user's company with associated entity "Spec". The
	''' prompt comes first, and mlFieldSetKey is preselected.
	''' </summary>
	Protected Function SpecDefDD() As String
		Dim dv As DataView
		Dim sFormat As String = "Select a Type of Specification Sheet"

		d.RemoveParameters()
		d.AddParameter("@OwnerEntityKey", s.CompanyKey)
		d.AddParameter("@AssociatedEntity", "Spec")

		dv = d.ExecuteDataView("spCF_tFieldSetGetList")
		dv.RowFilter = "Active = 1"

		Return u.DDSetSelected(u.DDBuildDropDown(dv, "FieldSetName", "FieldSetKey", sFormat), mlFieldSetKey)
	End Function

End Class
End Namespace
