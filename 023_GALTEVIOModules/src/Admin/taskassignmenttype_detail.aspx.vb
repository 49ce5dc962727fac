' Edits one task assignment type record. The first view either clears the form for adding or loads
' the record through GetData. A postback reads the posted fields through ReadForm, then acts on
' the command button. A save inserts or updates the type through stored procedures, then rewrites
' the custom field set's field list from the pipe-delimited SelectedKeys, and finally rewrites
' each service's Used/Notify settings. The key, the add-mode flag and the field set key go out as
' hidden fields at the end of Page_Load, and the next postback depends on reading them back.
Imports System.Data.SqlClient

Namespace Admin
Partial Class taskassignmenttype_detail
	Inherits GALTEVIO.Framework.Page

	Protected mlTaskAssignmentTypeKey As Long
	Protected mlCompanyKey As Long
	Protected msTaskAssignmentType As String
	Protected msCalendarColor As String
	Protected miActive As Integer
	Protected ServiceList As GALTEVIO.Framework.Controls.DataGrid
	Private msAE As String = "TaskAssignmentTypes"

	Protected mlFieldSetKey As Long
	Protected mlOwnerEntityKey As Long
	Protected msAssociatedEntity As String = "TaskAssignmentTypes"
	Protected msFieldSetName As String
	Private msSelectedKeys As String
	Private msSelectedNames As String

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("adminsetup_globaloptions")
		SetFocus("TaskAssignmentType")

		msListingPage = "taskassignmenttype.aspx"

		mlTaskAssignmentTypeKey = u.OverrideBlank(QS("TaskAssignmentTypeKey"), CType(0, Long), "")
		' On postback the posted hidden key wins over the query string, so a record inserted in an
		' earlier postback keeps its new key even though the URL still carries 0 or nothing.
		If IsPostBack Then mlTaskAssignmentTypeKey = u.OverrideBlank(Request.Form("TaskAssignmentTypeKey"), mlTaskAssignmentTypeKey, "")


		' Action
		If IsPostBack = False Then
			' First Load
			If Me.mlTaskAssignmentTypeKey = 0 Then
				' Add Mode
				ClearForm()
				mbAddMode = True
			Else
				' Update Mode
				GetData()
				mbAddMode = False
			End If
		Else
			' PostBack
			ReadForm()

			Select Case msCommandButton
				Case "Save"
					If mbAddMode Then
						Insert()
						If u.ErrorCount = 0 Then
							' GetData runs again after the field set is created, since Insert's
							' own GetData ran before that field set existed.
							InsertFieldSet()
							GetData()
						End If
					Else
						Update()
					End If
					If u.ErrorCount = 0 Then
						UpdateSelected()
					End If
					' SaveServices sits outside the error check; its own zero-key guard is what
					' skips it after a failed insert.
					SaveServices()

				Case "New"
					ClearForm()
					mbAddMode = True
				Case "Cancel"
					Cancel()
				Case "Delete"
					Delete()

				Case "DefineFields"
					Response.Redirect(u.BuildLink("../customfields/custom_fields.aspx", "AE=" & msAE & "&OEK=" & s.CompanyKey & "&ReturnLabel=Assignment Types&ReturnPage=../admin/taskassignmenttype_detail.aspx&ReturnEntity=" & msAE & "&ReturnKey=" & mlTaskAssignmentTypeKey, False))


				' Any other button value, including none, still saves the type but leaves the
				' field set and service settings untouched.
				Case Else
					' Nothing selected. flag as needing updated i.e. coming back from calendar popup
					If mbAddMode Then
						Insert()
						If u.ErrorCount = 0 Then
							InsertFieldSet()
							GetData()
						End If
					Else
						Update()
					End If
			End Select
		End If

		' The grid is bound after the action, so it shows what was just saved; with key 0 the list
		' is requested for key 0.
		GetServices()

		With Me.ctlFormTabs
			.Theme = CType(mlTheme, Short)
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Assignment Types", "taskassignmenttype.aspx")
			.AddCrumb("Edit Assignment Type", "")
			If Not mbAddMode Then
				' Only offered once a record exists, because the redirect passes
				' mlTaskAssignmentTypeKey as the return key.
				.AddAction("Define Fields", "Submit('DefineFields');", "#")
			End If
		End With

		With ctlFormButtons
			.AddStandardButtons(mbAddMode)
		End With
		AddSecondButton()
		' These hidden fields are what ReadForm and Page_Load read back on the next postback.
		AddField("AddMode", mbAddMode)

		AddField("TaskAssignmentTypeKey", mlTaskAssignmentTypeKey)
		AddField("FieldSetKey", mlFieldSetKey)

	End Sub

	Private Sub ClearForm()
		' Assigning Nothing to a Long gives 0, the value Page_Load and SaveServices treat as no
		' record; new types default to active.
		mlTaskAssignmentTypeKey = Nothing
		mlCompanyKey = s.CompanyKey
		msTaskAssignmentType = ""
		msCalendarColor = ""
		miActive = 1
		mlFieldSetKey = Nothing
	End Sub

	Private Sub ReadForm()
		' Note that all variables must be declared with an "m" prefix at the class level
		' This so the DataMgr can pick them up with the ReadForm routine
		GetButton("Save")
		' Add/update mode survives postbacks only through this hidden field; a missing value means
		' update mode.
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlCompanyKey = s.CompanyKey
		msTaskAssignmentType = u.OverrideBlank(Request.Form("TaskAssignmentType"))
		msCalendarColor = u.OverrideBlank(Request.Form("CalendarColor"))
		' A missing Active value reads as 0, i.e. inactive.
		miActive = u.OverrideBlank(Request.Form("Active"), CType(0, Long), "")
		mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), CType(0, Long), "")
		msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
		msSelectedNames = u.OverrideBlank(Request.Form("SelectedNames"))
	End Sub

	Private Function ValidateForm() As Boolean
		' Handle Validation
		u.Required(msTaskAssignmentType, "A Task Assignment Type Name is required")

		' Fails on any error already counted on the page, not only the name check above.
		If u.ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If
	End Function

	Private Sub Cancel()
		Response.Redirect(msListingPage)
	End Sub

	Private Sub GetData()

		d.RemoveParameters()
		d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, mlTaskAssignmentTypeKey)

		Me.row = d.ExecuteDataRow("sptTaskAssignmentTypeGet")

		' When no row comes back the form is cleared, setting the key to 0, so a later save would
		' insert instead of update.
		If d.Populated Then
			mlTaskAssignmentTypeKey = u.OverrideNull(row("TaskAssignmentTypeKey"), CType(0, Long))


			mlCompanyKey = u.OverrideNull(row("CompanyKey"), CType(0, Long))
			msTaskAssignmentType = u.OverrideNull(row("TaskAssignmentType"))
			msCalendarColor = u.OverrideNull(row("CalendarColor"))
			miActive = u.OverrideNull(row("Active"), CType(0, Long))
			mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), CType(0, Long))
		Else
			' No records
			ClearForm()
		End If
	End Sub


	Private Sub Update()

		If ValidateForm() = False Then Return
		d.RemoveParameters()


		d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, u.DBValue(mlTaskAssignmentTypeKey))
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
		d.AddParameter("@TaskAssignmentType", SqlDbType.VarChar, 200, u.DBValue(msTaskAssignmentType))
		d.AddParameter("@CalendarColor", SqlDbType.VarChar, 20, u.DBValue(msCalendarColor))
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))
		d.ExecNonQuery("sptTaskAssignmentTypeUpdate")

		' A return of 0 or more is success and reloads the row; -1 adds an error message.
		Select Case d.ReturnValue
			Case Is >= 0
				'Update was a success. Re-Fresh data and return to form 

				mbAddMode = False
				Me.ctlFormButtons.Updated()
				Me.GetData()

				AddRefreshListScript(LIST_tTaskAssignmentType)

			Case -1
				u.ErrorAdd("This value could not be updated")

		End Select

	End Sub

	Private Sub Insert()
		If ValidateForm() = False Then Return
		d.RemoveParameters()

		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
		d.AddParameter("@TaskAssignmentType", SqlDbType.VarChar, 200, u.DBValue(msTaskAssignmentType))
		d.AddParameter("@CalendarColor", SqlDbType.VarChar, 20, u.DBValue(msCalendarColor))
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))

		' The new key comes back through this output parameter and is read only after a successful
		' insert.
		d.AddIdentity("@oIdentity")


		d.ExecNonQuery("sptTaskAssignmentTypeInsert")

		If CDbl(d.ErrorCount) = CDbl(0) Then
			Select Case d.ReturnValue

				Case Is >= 0
					' Update was a success. 

					mlTaskAssignmentTypeKey = d.GetIdentity("@oIdentity")

					mbAddMode = False
					Me.ctlFormButtons.Added()

					Me.GetData()

					AddRefreshListScript(LIST_tTaskAssignmentType)

				' Staying in add mode means the next save tries the insert again.
				Case Else
					If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
					mbAddMode = True

			End Select
		End If

	End Sub

	Private Sub Delete()

		d.RemoveParameters()
		d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, mlTaskAssignmentTypeKey)
		d.ExecNonQuery("sptTaskAssignmentTypeDelete")

		If CDbl(d.ErrorCount) = CDbl(0) Then
			Select Case d.ReturnValue

				Case Is >= 0
					' Delete went through 
					AddRefreshListScript(LIST_tTaskAssignmentType)
					Response.Redirect(Me.msListingPage)

				Case Else
					If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
					mbAddMode = False

			End Select
		End If


	End Sub

	Private Sub SaveServices()
		' Without a saved type there is nothing to attach service settings to.
		If mlTaskAssignmentTypeKey = 0 Then
			Return
		End If

		d.RemoveParameters()
		d.AddParameter("@TaskAssignmentTypeKey", mlTaskAssignmentTypeKey)
		' All existing service rows are removed first and then recreated one per listed service.
		d.ExecNonQuery("sptTaskAssignmentTypeDeleteServiceList")

		' With no RemoveParameters in between, this adds CompanyKey alongside the key added above,
		' the same pair GetServices sends.
		d.AddParameter("@CompanyKey", s.CompanyKey)

		Dim dv As DataView = d.ExecuteDataView("sptTaskAssignmentTypeGetServiceList")
		For Each drv As DataRowView In dv
			d.RemoveParameters()
			d.AddParameter("@TaskAssignmentTypeKey", mlTaskAssignmentTypeKey)
			d.AddParameter("@ServiceKey", drv("ServiceKey"))

			' Each service's value comes from a form field named after its key, e.g. ServiceKey 7
			' reads Used_7 and Notify_7; a missing field gives 0.
			d.AddParameter("@Used", u.OverrideBlank(Request.Form("Used_" & drv("ServiceKey")), CType(0, Long), ""))
			d.AddParameter("@Notify", u.OverrideBlank(Request.Form("Notify_" & drv("ServiceKey")), CType(0, Long), ""))

			d.ExecNonQuery("sptTaskAssignmentTypeServiceInsert")
		Next

		dv.Dispose()
	End Sub

	Private Sub GetServices()
		d.RemoveParameters()
		d.AddParameter("@TaskAssignmentTypeKey", mlTaskAssignmentTypeKey)
		d.AddParameter("@CompanyKey", s.CompanyKey)
		ServiceList.DataSource = d.ExecuteDataView("sptTaskAssignmentTypeGetServiceList")
		ServiceList.DataBind()
	End Sub


	''' <summary>
	''' Lists the active field definitions for the current company under the TaskAssignmentTypes
	''' entity.
	''' </summary>
	Protected Function AvailableDD() As String
		d.RemoveParameters()
		d.AddParameter("@OwnerEntityKey", s.CompanyKey)
		d.AddParameter("@AssociatedEntity", msAE)
		d.AddParameter("@Active", 1)
		Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey", False)
	End Function

	Protected Function SelectedDD() As String
		' The first view builds the list from the stored field set. A postback rebuilds it from
		' the posted pipe lists, so the user's choices and order are shown again even if the save
		' failed.
		If Not IsPostBack Then
			d.RemoveParameters()
			d.AddParameter("@FieldSetKey", mlFieldSetKey)
			Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetFieldGet"), "FieldName", "FieldDefKey", False)
		Else
			'tweak to build from select box
			Dim saKeys() As String = Split(msSelectedKeys, "|")
			Dim saNames() As String = Split(msSelectedNames, "|")
			Dim i As Short
			Dim sOut As String = ""
			' Names are matched to keys by position, and empty segments are skipped, so "3|5|"
			' with "A|B|" gives two options; keys and names are HTML-encoded.
			For i = 0 To CShort(UBound(saKeys))
				If saKeys(i).Length > 0 Then
					sOut &= "<option value='" & Server.HtmlEncode(saKeys(i)) & "'>" & Server.HtmlEncode(saNames(i)) & "</option>"
				End If
			Next i
			SelectedDD = sOut
		End If
	End Function


	Private Sub UpdateSelected()
		' Runs only when the type already has a field set to rewrite.
		If u.ErrorCount = 0 And (mlFieldSetKey > 0) Then

			d.RemoveParameters()
			d.AddParameter("@FieldSetKey", mlFieldSetKey)
			' Every field is removed first, so an empty posted selection leaves the set empty.
			d.ExecNonQuery("spCF_tFieldSetFieldDelete")

			Dim saKeys() As String
			Dim lCount As Long

			' This local s hides the page's s member within this method.
			Dim s As String = u.OverrideBlank(Request.Form("SelectedKeys"))
			If s.Trim.Length = 0 Then Return

			saKeys = Split(s, "|")

			For lCount = 0 To UBound(saKeys)
				If saKeys(CInt(lCount)).Length > 0 Then
					' DisplayOrder is the 1-based position in the posted string, counting skipped
					' empty segments: "4||9" stores 4 at 1 and 9 at 3.
					InsertField(CLng(saKeys(CInt(lCount))), lCount + 1)
				End If
			Next
		End If
	End Sub


	Private Sub InsertField(ByVal FieldDefKey As Long, ByVal DisplayOrder As Long)
		d.RemoveParameters()
		d.AddParameter("@FieldSetKey", mlFieldSetKey)
		d.AddParameter("@FieldDefKey", FieldDefKey)
		d.AddParameter("@DisplayOrder", DisplayOrder)
		d.ExecNonQuery("spCF_tFieldSetFieldInsert")
	End Sub


	Private Sub InsertFieldSet()
		d.RemoveParameters()
		' The set is owned by the type's key, its name is the associated-entity string, and it
		' takes the type's Active value.
		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, mlTaskAssignmentTypeKey)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity)
		d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, msAssociatedEntity)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))

		d.AddParameter("@UserKey", s.UserKey)

		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("spCF_tFieldSetInsert")
	End Sub

End Class
End Namespace
