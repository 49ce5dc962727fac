' Edits one company's field set for an associated entity: its name, its active flag and the
' ordered list of field definitions it contains. SetEntitySpecific decides from the entity whether
' sets are named (PO and Spec) or implicit; implicit sets are looked up, or created and named
' after the entity. Postbacks rebuild state from the hidden AddMode, FieldSetKey and
' AssociatedEntity fields, then act on the command button. Save writes the set row first and then
' replaces its field list from the pipe-delimited SelectedKeys. Several methods reset the shared
' parameter list and overwrite the shared row, so each must finish with one before the next
' starts.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace CustomFields
Public Class fieldset_entity_detail
	Inherits Framework.Page

	''' <summary>
	''' mlFieldSetKey 0 means no stored set yet; mlOwnerEntityKey is always the current company.
	''' </summary>
	Protected mlFieldSetKey, mlOwnerEntityKey As Long
	Protected msAssociatedEntity, msFieldSetName, msHeader As String

	Private msListingHeader As String
	''' <summary>
	''' These flags and labels are filled only by SetEntitySpecific and keep their defaults for
	''' entities it does not list.
	''' </summary>
	Private mbListingCrumb As Boolean = False
	Protected mbShowFieldSetName As Boolean = False
	Protected mbShowActiveFlag As Boolean = False
	Protected msFieldSetNameLabel As String
	Protected miActive As Integer = 1

	''' <summary>
	''' msSelectedKeys and msSelectedNames are parallel pipe-delimited lists of FieldDefKeys and
	''' names, in display order.
	''' </summary>
	Protected msAvailableEntity, msSelectedKeys As String
	Protected msCreatedBy, msCreatedDate, msUpdatedBy, msUpdatedDate As String
	Private msSelectedNames As String
	Private mbShowExportAction As Boolean

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage()

		mlOwnerEntityKey = s.CompanyKey

		If Not IsPostBack Then
			mlFieldSetKey = OverrideBlank(QS("FieldSetKey", False), 0, "")
			msAssociatedEntity = OverrideBlank(QS("AssociatedEntity", False), "")
			SetEntitySpecific()
			' For implicit sets, the company's existing set key comes from spCF_GetAEFieldSet.
			If Not mbShowFieldSetName And mlFieldSetKey = 0 Then GetAEFieldSet()
			' Still 0 means no set exists. Named entities start in add mode; implicit ones get a
			' set created at once, e.g. entity "Campaign" gives set name "Campaign".
			If mlFieldSetKey = 0 Then
				' FieldSet key is not passed in, there is either no field set to this Entity, or no need to name the FieldSet
				If mbShowFieldSetName Then
					mbAddMode = True
				Else
					msFieldSetName = msAssociatedEntity
					FieldSetInsert()
				End If
			End If
		Else
			' ReadForm calls SetEntitySpecific, so the flags match the posted entity before the
			' button is handled.
			ReadForm()

			Select Case msCommandButton
				Case "Save"
					If ValidateForm() Then

						' The insert sets mlFieldSetKey from the new identity, which Update and
						' its ownership check then need.
						If mbAddMode Then
							FieldSetInsert()
							Update()
						Else
							Update()
						End If

						Call AddRefreshListScript(LIST_cfFieldSets)
						' Cleared so the hidden AddMode field posts False next time.
						mbAddMode = False

					End If

				Case "New"
					ClearForm()
					mbAddMode = True

				Case "Delete"
					Delete()

				Case "Cancel"
					SetEntitySpecific()
					Cancel()

				Case "DefineFields"
					' Return values are passed so custom_fields.aspx can link back to this set and
					' entity.
					Response.Redirect(BuildLink("custom_fields.aspx", "AE=" & msAvailableEntity & "&OEK=" & s.CompanyKey & "&ReturnLabel=" & msHeader & "&ReturnPage=fieldset_entity_detail.aspx&FieldSetKey=" & mlFieldSetKey & "&ReturnEntity=" & msAssociatedEntity, False))

				Case "Export"
					Response.Redirect(BuildLink("../dataexchange/export_specsheets.aspx", "FieldSetKey=" & mlFieldSetKey, False))

			End Select

		End If

		' For named sets the name, active flag and audit fields are reloaded from the stored row
		' after every branch; with key 0 no row is found and the values stay as they are.
		If mbShowFieldSetName Then
			GetData()
			SetFocus("FieldSetName")
		End If

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Admin
			If mbListingCrumb Then .AddCrumb(msListingHeader, msListingPage)
			.AddCrumb(msHeader, "")
			' Define Fields and Export need an existing key, so they are hidden in add mode.
			If Not mbAddMode Then
				.AddAction("Define Fields", "Submit('DefineFields');", "#")
				If mbShowExportAction Then .AddAction("Export", "", BuildLink("../dataexchange/export_specsheets.aspx", "FieldSetKey=" & mlFieldSetKey, False))
			End If
		End With

		With ctlFormButtons
			If mbShowFieldSetName Then
				' Implicit sets get only Save and Cancel, since they cannot be created or deleted
				' here.
				.AddStandardButtons(mbAddMode, False)
			Else
				.AddButton(" Save ")
				.AddButton("Cancel")
            End If

            .StatusMsg = msStatus
        End With
		AddSecondButton()

		' ReadForm reads these back on the next post.
		AddField("AddMode", CStr(mbAddMode))
		AddField("FieldSetKey", CStr(mlFieldSetKey))
		AddField("AssociatedEntity", msAssociatedEntity)

	End Sub

	Private Sub ClearForm()
		mlFieldSetKey = 0
		msFieldSetName = Nothing
		msSelectedKeys = ""
		msSelectedNames = ""
	End Sub

	Private Sub ReadForm()
		GetButton("Save", "CommandButton")

		mlFieldSetKey = OverrideBlank(Request.Form("FieldSetKey"), 0, "")
		mbAddMode = OverrideBlank(Request.Form("AddMode"), False, "")
		msAssociatedEntity = OverrideBlank(Request.Form("AssociatedEntity"), "")
		SetEntitySpecific()

		If mbShowFieldSetName Then
			msFieldSetName = OverrideBlank(Request.Form("FieldSetName"), "")
		Else
			msFieldSetName = msAssociatedEntity
		End If
		' Implicit sets are always stored as active (1).
		If mbShowActiveFlag Then
			miActive = CheckBoxDBVal(Request.Form("Active"))
		Else
			miActive = 1
		End If

		' The posted names are used only to redraw the assigned list on postback.
		msSelectedKeys = OverrideBlank(Request.Form("SelectedKeys"))
		msSelectedNames = OverrideBlank(Request.Form("SelectedNames"))
	End Sub

	Private Function ValidateForm() As Boolean

		' Only named sets have a required field; errors already counted also make validation fail.
		If mbShowFieldSetName Then Required(msFieldSetName, "A Field Set Name is required")

		If u.ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If
	End Function

	Private Sub Cancel()
		GetData()
	End Sub

	Private Sub GetData()

		d.RemoveParameters(False)

		d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
		row = d.ExecuteDataRow("spCF_tFieldSetGet")
		If d.Populated Then
			msFieldSetName = OverrideNull(row("FieldSetName"), "")
			' A null Active reads as 0 (inactive).
			miActive = OverrideNull(row("Active"), 0)
			msCreatedBy = OverrideNull(row("CreatedBy"), "")
			msCreatedDate = OverrideNull(row("CreatedByDate"), "")
			msUpdatedBy = OverrideNull(row("UpdatedBy"), "")
			msUpdatedDate = OverrideNull(row("DateUpdated"), "")
		End If
	End Sub

	Private Sub Update()
		' Returns without saving or setting a status when the stored row is missing or belongs to
		' another company.
		If Not IsOwnFieldSet() Then Return

		d.RemoveParameters(False)

		d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(mlFieldSetKey), 0, 0)
		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, DBValue(mlOwnerEntityKey), 0, 0)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, DBValue(msAssociatedEntity), 0, 0)
		d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, DBValue(msFieldSetName), 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)
		d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
		d.ExecNonQuery("spCF_tFieldSetUpdate")

		UpdateFields()

		msStatus = "(Updated)"
		f.LogEvent(s.CompanyKey, s.UserKey, "System Setup Custom Fields", mlFieldSetKey, msFieldSetName & "CF_Field Updated", 0, "Custom " & msFieldSetName & " Fields Updated", "", "", 0)
	End Sub

	''' <summary>
	''' Replaces the set's fields: it deletes all links, then inserts each key above 0 with its
	''' array index as DisplayOrder. Indices still advance over skipped entries, so "12|0|7" stores
	''' 12 at order 0 and 7 at order 2.
	''' </summary>
	Private Sub UpdateFields()

		Dim lasFieldDefKeys() As String = Split(msSelectedKeys, "|")
		Dim llFieldDefKey, llArrayIndex As Long

		' First delete all
		d.RemoveParameters(False)
		d.AddParameter("@FieldSetKey", SqlDbType.Int, mlFieldSetKey)
		d.ExecNonQuery("spCF_tFieldSetFieldDelete")

		For llArrayIndex = LBound(lasFieldDefKeys) To UBound(lasFieldDefKeys)
			llFieldDefKey = OverrideBlank(lasFieldDefKeys(llArrayIndex), 0, "")
			If llFieldDefKey > 0 Then
				d.RemoveParameters(False)
				d.AddParameter("@FieldSetKey", SqlDbType.Int, mlFieldSetKey)
				d.AddParameter("@FieldDefKey", SqlDbType.Int, llFieldDefKey)
				d.AddParameter("@DisplayOrder", SqlDbType.Int, llArrayIndex)
				d.ExecNonQuery("spCF_tFieldSetFieldInsert")
			End If
		Next

	End Sub

	''' <summary>
	''' False when spCF_tFieldSetGet returns no row or the row's OwnerEntityKey differs from the
	''' current company; a null owner counts as 0.
	''' </summary>
	Private Function IsOwnFieldSet() As Boolean
		d.RemoveParameters(False)
		d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
		row = d.ExecuteDataRow("spCF_tFieldSetGet")
		Return d.Populated AndAlso OverrideNull(row("OwnerEntityKey"), 0) = mlOwnerEntityKey
	End Function

	Private Sub Delete()
		If Not IsOwnFieldSet() Then
			u.ErrorAdd("This record cannot be deleted")
			Return
		End If
		d.RemoveParameters(False)
		d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(mlFieldSetKey), 0, 0)
		d.ExecNonQuery("spCF_tFieldSetDelete")

		' Return value 1 is success and goes to the listing page. -1 means Project Requests use
		' the spec sheet, and any other value means other records refer to the set.
		Select Case d.ReturnValue
			Case 1  ' success
				Response.Redirect(msListingPage)

			Case -1
				u.ErrorAdd("This Spec Sheet cannot be deleted because it is used by Project Requests ")

			Case Else
				u.ErrorAdd("This record cannot be deleted because it is used by other records in the database")
		End Select
	End Sub

	Private Sub GetAEFieldSet()
		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity, 0, 0)
		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, mlOwnerEntityKey, 0, 0)
		d.ExecNonQuery("spCF_GetAEFieldSet")
		' The procedure's return value is taken as the key; 0 is treated by Page_Load as no set.
		mlFieldSetKey = d.ReturnValue
	End Sub

	Private Sub FieldSetInsert()
		d.RemoveParameters(False)

		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, mlOwnerEntityKey, 0, 0)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity, 0, 0)
		d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, msFieldSetName, 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)
		d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("spCF_tFieldSetInsert")

		' The new key comes back through the @oIdentity output parameter.
		mlFieldSetKey = d.GetParameterValue("@oIdentity")

	End Sub

	''' <summary>
	''' Each case returns early. An unlisted entity leaves msAvailableEntity, msHeader and the
	''' listing page as they were, so it has no field pool or header. Employees, Company, Contact
	''' and Project share the "General" pool of field definitions, with a header such as "Company
	''' Fields".
	''' </summary>
	Private Sub SetEntitySpecific()
		Select Case msAssociatedEntity
			Case "PO_Header", "PO_Detail"
				msAvailableEntity = msAssociatedEntity
				msListingPage = BuildLink("fieldset.aspx", "AssociatedEntity=" & msAssociatedEntity, False)
				If msAssociatedEntity = "PO_Header" Then
					msListingHeader = "Define PO Header Field Groups"
					msHeader = "PO Header Field Group Detail"
				Else
					msListingHeader = "Define PO Line Field Groups"
					msHeader = "PO Line Field Group Detail"
				End If
				mbListingCrumb = True
				mbShowFieldSetName = True
				msFieldSetNameLabel = "Field Group Name"
				Return
			Case "Spec"
				msAvailableEntity = msAssociatedEntity
				msListingPage = BuildLink("fieldset.aspx", "AssociatedEntity=" & msAssociatedEntity, False)
				msListingHeader = "Project Spec Sheets"
				msHeader = "Project Spec Sheet Detail"
				mbListingCrumb = True
				mbShowFieldSetName = True
				msFieldSetNameLabel = "Spec Sheet Name"
				mbShowActiveFlag = True
				mbShowExportAction = True
				Return
			Case "Employees", "Company", "Contact", "Project"
				msAvailableEntity = "General"
				msHeader = msAssociatedEntity & " Fields"
				msListingPage = "../admin/default.aspx"
				Return
			Case "Campaign"
				msAvailableEntity = "Campaign"
				msHeader = "Campaign Fields"
				msListingPage = "../admin/default.aspx"
				Return
			Case "StatusReport"
				msAvailableEntity = "StatusReport"
				msHeader = "Project Status Report Fields"
				msListingPage = "../admin/default.aspx"
				Return
			Case "Retainer"
				msAvailableEntity = "Retainer"
				msHeader = "Retainer Fields"
				msListingPage = "../admin/default.aspx"
				Return
			Case "Activity"
				msAvailableEntity = "Activity"
				msHeader = "Activity Fields"
				msListingPage = "../admin/default.aspx"
				Return
			Case "Lead"
				msAvailableEntity = "Lead"
				msHeader = "Opportunity Fields"
				msListingPage = "../admin/default.aspx"
				Return
		End Select

	End Sub

	''' <summary>
	''' Builds options from the active field definitions in msAvailableEntity's pool for the current
	''' company, keyed by FieldDefKey.
	''' </summary>
	Protected Function GetAvailableDD() As String

		d.RemoveParameters(False)
		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAvailableEntity, 0, 0)
		d.AddParameter("@Active", 1, 0, 0)

		Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey", True)

	End Function

	Protected Function GetAssignedDD() As String

		Dim lsOptions As String = ""

		' On first load or Cancel the list comes from the stored set; otherwise it is rebuilt from
		' the posted parallel lists, so what was posted is shown back.
		If Not IsPostBack OrElse msCommandButton = "Cancel" Then
			' First read in existing from DB
			d.RemoveParameters(False)

			d.AddParameter("@FieldSetKey", SqlDbType.Int, mlFieldSetKey)
			Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetFieldGet"), "FieldName", "FieldDefKey", False)
		Else
			' Postback - read from Posted fields
			Dim lasFieldDefKeys() As String = Split(msSelectedKeys, "|")
			Dim lasFieldNames() As String = Split(msSelectedNames, "|")
			Dim liArrayIndex As Int16

			For liArrayIndex = 0 To UBound(lasFieldDefKeys)
				' Empty keys are skipped. Each name is taken from the same position as its key,
				' and both are HTML-encoded before being placed in the option.
				If lasFieldDefKeys(liArrayIndex).Length > 0 Then
					lsOptions = lsOptions & "<option value='" & Server.HtmlEncode(lasFieldDefKeys(liArrayIndex)) & "'>" & Server.HtmlEncode(lasFieldNames(liArrayIndex)) & "</option>"
				End If
			Next

			Return lsOptions

		End If

	End Function

End Class
End Namespace
