' Edits one contact user record on a mobile page. A first load either fills the page fields from
' sptUserGet or clears them for a new contact. A postback reads posted values and hidden fields
' back into those fields, then acts on the command button that was pressed. Saving runs
' ValidateForm, then Insert or Update, which call UpdateAddress to link the mailing address and
' GetData to reload. UpdateCF then stores custom field values. The protected fields carry state
' between these methods and into the markup and dropdown builders, and the hidden fields written
' at the end of Page_Load carry key values across round trips.
Namespace Mobile
Partial Public Class contact_edit
	Inherits GALTEVIO.Framework.Page

	Protected mlUserKey As Long
	Protected mlCompanyKey As Long
	Protected msCompanyName As String
	Protected msFirstName As String
	Protected msMiddleName As String
	Protected msLastName As String
	Protected msSalutation As String
	Protected msPhone1 As String
	Protected msPhone2 As String
	Protected msCell As String = ""
	Protected msFax As String
	Protected msPager As String
	Protected msTitle As String
	Protected msEmail As String
	Protected mlOwnerCompanyKey As Long
	Protected mdteLastLogin As String
	Protected miContactMethod As Integer
	Protected miShowHints As Integer
	Protected mlPreferenceKey As Long
	Protected mdteDateAdded As String
	Protected mdteDateUpdated As String
	Protected mlTimeZoneIndex As Long
	Protected mlCustomFieldKey As Long
	Protected msCustomFields As String
	''' <summary>
	''' Custom field editor for this contact; LoadCF must give it a session and a field set key
	''' before GetData, ReadFromForm or RenderForInput are used.
	''' </summary>
	Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
	Protected mlOfficeKey As Long
	Protected mlVendorKey As Long
	Protected mlDepartmentKey As Long
	Protected msSystemID As String
	''' <summary>
	''' Comes from the ShowHeader query value and defaults to True; it sets header visibility and
	''' decides whether a successful delete redirects to the listing page.
	''' </summary>
	Protected bShowHeader As Boolean
	Protected rCompany As DataRow
	''' <summary>
	''' 0 means the address defaults from the company and -1 means a new address typed for this
	''' contact, matching the first two options of DefaultAddressDD; any positive value is an
	''' existing address key.
	''' </summary>
	Protected mlAddressKey As Long
	Protected msAddressName As String
	Protected msAddress1 As String
	Protected msAddress2 As String
	Protected msAddress3 As String
	Protected msCity As String
	Protected msState As String
	Protected msPostalCode As String
	Protected msCountry As String
	Protected msDefaultCalendarColor As String
	''' <summary>
	''' Set by GetAddressData when the loaded address has no Entity, meaning it belongs to the
	''' company rather than to this user.
	''' </summary>
	Protected mbCompanyLevelAddress As Boolean
	''' <summary>
	''' The time zone as it was when the record was loaded; it round-trips in a hidden field so
	''' Update can tell whether the zone changed.
	''' </summary>
	Protected miOldTimeZoneIndex As Long

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		DualModeQS = True
		InitPage("admincontact", "")
		MobileHeader.s = s
		moCF.Session = s
		' A missing ShowHeader value leaves the header shown.
		bShowHeader = u.OverrideBlank(QS("ShowHeader", False), True, "")
		Header1.Visible = bShowHeader

		SetFocus("FirstName")

		msListingPage = "contacts.aspx"
		' A UserKey of 0, or none at all, starts the page in add mode.
		mlUserKey = u.OverrideBlank(QS("UserKey", False), 0L, "")

		If Not (IsPostBack) Then '============================================INITIAL PAGE LOAD
			If mlUserKey = 0 Then
				ClearForm()
				mbAddMode = True
			Else
				GetData()
				mbAddMode = False
			End If
			LoadCF()
		Else '=========================================================POST BACK AND GET HIDDEN INFO
			' Fields are not kept between requests, so every postback first rebuilds them from the
			' posted form, including the hidden fields added at the end of Page_Load.
			ReadForm()
			' Runs before any command so a contact owned by another company is redirected away
			' before it can be saved or deleted.
			If mlUserKey <> 0 Then VerifyOwnerCompany()
			LoadCF()
			' Runs after LoadCF so the posted custom field values are applied on top of the loaded
			' field set.
			moCF.ReadFromForm()
			Select Case msCommandButton

				Case "Save" '---------------------------------------------------------------------SAVE
					If s.Right("cm_editcontacts") Then
						' For an insert, Insert has already replaced mlUserKey with the new
						' identity, so UpdateCF links the custom fields to the new user; when
						' errors were recorded, ValidateForm has already called UpdateCF.
						If mbAddMode Then Insert() Else Update()
						If u.ErrorCount = 0 Then UpdateCF()
					End If


				Case "New" '-----------------------------------------------------------------------NEW
					ClearForm()
					mbAddMode = True

				Case "Cancel" '-----------------------------------------------------------------CANCEL
					Cancel()

				Case "Delete" '-----------------------------------------------------------------DELETE
					If s.Right("cm_editcontacts") AndAlso s.Right("cm_allowdelete") Then Delete()

				Case "ChangeCompany" 'Sent from picker window
					' The picker window posts the new CompanyKey in the hidden field, so only the
					' display name has to be looked up.
					msCompanyName = f.GetCompanyName(mlCompanyKey)

				Case "RemoveCompany"
					mlCompanyKey = 0
					msCompanyName = ""

				Case "HandleMailingAddressDD"
					' Reloads the address fields for the key just chosen in the mailing address
					' dropdown.
					GetAddressData()

				Case "RefreshParent"
					' Skipped for -1, the new-address choice, so the address the user is typing
					' stays as posted.
					If mlAddressKey <> -1 Then GetAddressData()

			End Select
		End If
		' Rendered after the commands have run, so the inputs reflect a save, clear or delete that
		' just happened.
		msCustomFields = moCF.RenderForInput(False)

		With ctlFormButtons
			' Without cm_editcontacts no buttons are offered at all; New and Delete appear only
			' for a record that already exists.
			If s.Right("cm_editcontacts") Then
				.AddButton(" Save ")
				.AddButton("Cancel")
				If Not mbAddMode Then
					.AddButton(" New ")
					If s.Right("cm_allowdelete") Then .AddButton("Delete")
				End If
			End If
			.StatusMsg = msStatus
		End With

		AddSecondButton()

		' These hidden fields are what ReadForm reads back on the next postback; OldTimeZoneIndex
		' in particular must survive until Save so a time zone change can be detected.
		AddField("ShowHeader", bShowHeader)
		AddField("AddMode", mbAddMode)
		AddField("CompanyKey", mlCompanyKey)
		AddField("CompanyName", msCompanyName)
		AddField("UserKey", mlUserKey)
		AddField("CustomFieldKey", mlCustomFieldKey)
		AddField("OldTimeZoneIndex", miOldTimeZoneIndex)

	End Sub

	''' <summary>
	''' Resets every field to the values for a new contact. The time zone comes from the
	''' SystemTimeZoneIndex app setting, or 35 when that is blank, and the old index is set to the
	''' same value so the first save does not shift calendar events. The custom field set key is set
	''' to 0 before GetData so the editor loads an empty set.
	''' </summary>
	Private Sub ClearForm()
		mlUserKey = 0
		mlCompanyKey = 0
		msCompanyName = ""
		msFirstName = Nothing
		msMiddleName = Nothing
		msLastName = Nothing
		msSalutation = Nothing
		msPhone1 = Nothing
		msPhone2 = Nothing
		msCell = Nothing
		msFax = Nothing
		msPager = Nothing
		msTitle = Nothing
		msEmail = Nothing
		msSystemID = Nothing
		mdteLastLogin = ""
		miContactMethod = 0
		miShowHints = 1
		mlPreferenceKey = 0
		mlCustomFieldKey = 0
		mdteDateAdded = ""
		mdteDateUpdated = ""
		mlTimeZoneIndex = u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35L, "")
		miOldTimeZoneIndex = mlTimeZoneIndex

		msAddressName = Nothing
		mlAddressKey = 0
		msAddress1 = Nothing
		msAddress2 = Nothing
		msAddress3 = Nothing
		msCity = Nothing
		msState = Nothing
		msPostalCode = Nothing
		msDefaultCalendarColor = Nothing

		moCF.ObjectFieldSetKey = 0
		moCF.GetData()
	End Sub

	Private Sub ReadForm()
		GetButton("Save", "CommandButton")
		mlUserKey = u.OverrideBlank(Request.Form("UserKey"), 0L, "")
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0L, "")
		msCompanyName = u.OverrideBlank(Request("CompanyName"), "")
		msFirstName = u.OverrideBlank(Request("FirstName"), "")
		msMiddleName = u.OverrideBlank(Request("MiddleName"), "")
		msLastName = u.OverrideBlank(Request("LastName"), "")
		msSalutation = u.OverrideBlank(Request("Salutation"), "")
		msPhone1 = u.OverrideBlank(Request("Phone1"), "")
		msPhone2 = u.OverrideBlank(Request("Phone2"), "")
		msCell = u.OverrideBlank(Request("Cell"), "")
		msFax = u.OverrideBlank(Request("Fax"), "")
		msPager = u.OverrideBlank(Request("Pager"), "")
		msTitle = u.OverrideBlank(Request("Title"), "")
		msEmail = u.OverrideBlank(Request("Email"), "")
		msSystemID = u.OverrideBlank(Request("SystemID"), "")
		mdteLastLogin = u.OverrideBlank(Request.Form("LastLogin"), "")
		' The posted value is read as a Long and narrowed with CInt to fit the Integer field.
		miContactMethod = CInt(u.OverrideBlank(Request.Form("ContactMethod"), 0L, ""))
		miShowHints = u.CheckBoxDBVal(Request.Form("ShowHints"))
		mlPreferenceKey = u.OverrideBlank(Request.Form("PreferenceKey"), 0L, "")
		mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0L, "")
		' A blank posted time zone falls back to the SystemTimeZoneIndex app setting, and then to
		' 35, the same chain that ClearForm and GetData use.
		mlTimeZoneIndex = u.OverrideBlank(Request.Form("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35L, ""), "")

		msAddressName = u.OverrideBlank(Request.Form("AddressName"), "")
		msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
		msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
		msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
		msCity = u.OverrideBlank(Request.Form("City"), "")
		msState = u.OverrideBlank(Request.Form("State"), "")
		msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
		msCountry = u.OverrideBlank(Request.Form("Country"), "")
		mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0L, "")
		' Comes from the hidden field written by Page_Load; it is 0 if that field is missing, and
		' any nonzero zone then counts as changed in Update.
		miOldTimeZoneIndex = u.OverrideBlank(Request.Form("OldTimeZoneIndex"), 0L, "")
		msDefaultCalendarColor = u.OverrideBlank(Request.Form("DefaultCalendarColor"), "")
	End Sub

	''' <summary>
	''' Records every problem found instead of stopping at the first one, and returns False if any
	''' error was recorded, including errors added before this call.
	''' </summary>
	Private Function ValidateForm() As Boolean

		u.Required(msFirstName, "A First Name is required")
		u.Required(msLastName, "A Last Name is required")

		' The email is optional, so its format is checked only when one was entered.
		If msEmail.Length > 0 Then u.ValidateEMail(msEmail, "The email address specified is not a valid format")

		' Choosing a new address (-1) requires a name for it.
		If mlAddressKey = -1 Then If msAddressName.Length = 0 Then u.ErrorAdd("An address name is required")
		' For an existing address, a name is required only when the address is user-level (Entity
		' not null); company-level addresses are not edited from this page, so their name is not
		' checked.
		If mlAddressKey > 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey, 0, 0)
			row = d.ExecuteDataRow("sptAddressGet")
			If d.Populated Then
				If Not IsDBNull(row("Entity")) Then
					If msAddressName.Length = 0 Then u.ErrorAdd("An address name is required")
				End If
			End If
		End If

		If Not moCF.Validate Then u.ErrorAdd(moCF.ErrorString)

		' On failure the custom field values are still passed through UpdateCF before the caller
		' is told to stop.
		If u.ErrorCount > 0 Then
			UpdateCF()
			Return False
		End If

		Return True
	End Function

	Private Sub Cancel()
		Response.Redirect(msListingPage)
	End Sub

	''' <summary>
	''' Loads the contact from sptUserGet into the page fields and then loads its address. If no row
	''' comes back, the form is cleared and the error HTML is shown.
	''' </summary>
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		row = d.ExecuteDataRow("sptUserGet")

		If d.Populated Then
			mlUserKey = u.OverrideNull(row("UserKey"), 0L)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0L)
			msCompanyName = u.OverrideNull(row("CompanyName"), "")
			msFirstName = u.OverrideNull(row("FirstName"), "")
			msMiddleName = u.OverrideNull(row("MiddleName"), "")
			msLastName = u.OverrideNull(row("LastName"), "")
			msSalutation = u.OverrideNull(row("Salutation"), "")
			msPhone1 = u.OverrideNull(row("Phone1"), "")
			msPhone2 = u.OverrideNull(row("Phone2"), "")
			msCell = u.OverrideNull(row("Cell"), "")
			msFax = u.OverrideNull(row("Fax"), "")
			msPager = u.OverrideNull(row("Pager"), "")
			msTitle = u.OverrideNull(row("Title"), "")
			msEmail = u.OverrideNull(row("Email"), "")
			msSystemID = u.OverrideNull(row("SystemID"), "")
			' A stored null time zone falls back to the app setting, and then to 35.
			mlTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35L, ""))
			' Records the zone as loaded; Update compares against it on the next save.
			miOldTimeZoneIndex = mlTimeZoneIndex
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0L)
			mlAddressKey = u.OverrideNull(row("AddressKey"), 0L)
			msDefaultCalendarColor = u.OverrideBlank(row("DefaultCalendarColor"), "")
			' A contact owned by a company other than the session's is never shown; the page
			' redirects instead.
			If u.OverrideNull(row("OwnerCompanyKey"), 0L) <> s.CompanyKey Then
				Response.Redirect("contact.aspx")
			End If
			GetAddressData()
		Else
			ClearForm()
			msErrors = d.ErrorsHTML()
		End If
	End Sub

	''' <summary>
	''' Repeats the ownership check from GetData without overwriting the posted edits in the fields.
	''' When no row is found, nothing happens and processing continues.
	''' </summary>
	Private Sub VerifyOwnerCompany()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		row = d.ExecuteDataRow("sptUserGet")
		If d.Populated Then
			If u.OverrideNull(row("OwnerCompanyKey"), 0L) <> s.CompanyKey Then
				Response.Redirect("contact.aspx")
			End If
		End If
	End Sub

	''' <summary>
	''' Loads the address for mlAddressKey. A user-level address fills the address fields. A
	''' company-level address (Entity null) only sets mbCompanyLevelAddress and leaves the address
	''' fields as they were.
	''' </summary>
	Private Sub GetAddressData()
		d.RemoveParameters(False)
		d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey, 0, 0)
		row = d.ExecuteDataRow("sptAddressGet")

		mbCompanyLevelAddress = False

		If d.Populated Then
			If IsDBNull(row("Entity")) Then
				mbCompanyLevelAddress = True
			Else
				msAddressName = u.OverrideNull(row("AddressName"), "")
				msAddress1 = u.OverrideNull(row("Address1"), "")
				msAddress2 = u.OverrideNull(row("Address2"), "")
				msAddress3 = u.OverrideNull(row("Address3"), "")
				msCity = u.OverrideNull(row("City"), "")
				msState = u.OverrideNull(row("State"), "")
				msPostalCode = u.OverrideNull(row("PostalCode"), "")
				msCountry = u.OverrideNull(row("Country"), "")

			End If
		End If
	End Sub

	''' <summary>
	''' Saves an existing contact through sptUserUpdate once validation passes. Negative return
	''' values become messages, -1 for a duplicate user ID and -2 when the company would be left
	''' without an administrator. On success the page shifts calendar events if the time zone
	''' changed, updates the address link, and reloads.
	''' </summary>
	Private Sub Update()
		If ValidateForm() Then
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(mlUserKey), 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
			d.AddParameter("@FirstName", SqlDbType.VarChar, 100, u.DBValue(msFirstName), 0, 0)
			d.AddParameter("@MiddleName", SqlDbType.VarChar, 100, u.DBValue(msMiddleName), 0, 0)
			d.AddParameter("@LastName", SqlDbType.VarChar, 100, u.DBValue(msLastName), 0, 0)
			d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(msSalutation), 0, 0)
			d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(msPhone1), 0, 0)
			d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(msPhone2), 0, 0)
			d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(msCell), 0, 0)
			d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(msFax), 0, 0)
			d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(msPager), 0, 0)
			d.AddParameter("@Title", SqlDbType.VarChar, 200, u.DBValue(msTitle), 0, 0)
			d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(msEmail), 0, 0)
			d.AddParameter("@SystemID", SqlDbType.VarChar, 500, u.DBValue(msSystemID), 0, 0)
			' The owner is always the session company, not a posted value.
			d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
			d.AddParameter("@ContactMethod", SqlDbType.TinyInt, 16, u.DBValue(miContactMethod), 0, 0)
			' Department, office and supervisor are sent as fixed values here rather than taken
			' from the form.
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(0), 0, 0)
			d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(mlTimeZoneIndex), 0, 0)
			d.AddParameter("@Supervisor", SqlDbType.TinyInt, 16, 0, 0, 0)
			d.AddParameter("@DefaultCalendarColor", SqlDbType.VarChar, 50, msDefaultCalendarColor, 0, 0)
			d.ExecNonQuery("sptUserUpdate")

			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then 'Dupe email error
					AppendError("There is already a user with the same User ID")
				ElseIf d.ReturnValue = -2 Then 'Account at 0 seats
					AppendError("There must be at least one administrator for the company.")
				End If
			Else

				' For example, with a loaded zone of 35 and a posted zone of 10,
				' ChangeTimeZoneCalendarEvents is called with 35 and 10. The old index is then set
				' to 10, so a second save of the same zone shifts nothing.
				If mlTimeZoneIndex <> miOldTimeZoneIndex Then
					f.ChangeTimeZoneCalendarEvents(mlUserKey, CInt(miOldTimeZoneIndex), CInt(mlTimeZoneIndex))
					miOldTimeZoneIndex = mlTimeZoneIndex
				End If


				UpdateAddress()

				mbAddMode = False
				msStatus = "(Updated)"

				' Reloads from the database so the page shows the stored values, including a newly
				' assigned address key.
				GetData()

			End If
		End If
	End Sub

	Private Sub Insert()
		If ValidateForm() Then
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
			d.AddParameter("@FirstName", SqlDbType.VarChar, 100, u.DBValue(msFirstName), 0, 0)
			d.AddParameter("@MiddleName", SqlDbType.VarChar, 100, u.DBValue(msMiddleName), 0, 0)
			d.AddParameter("@LastName", SqlDbType.VarChar, 100, u.DBValue(msLastName), 0, 0)
			d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(msSalutation), 0, 0)
			d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(msPhone1), 0, 0)
			d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(msPhone2), 0, 0)
			d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(msCell), 0, 0)
			d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(msFax), 0, 0)
			d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(msPager), 0, 0)
			d.AddParameter("@Title", SqlDbType.VarChar, 50, u.DBValue(msTitle), 0, 0)
			d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(msEmail), 0, 0)
			d.AddParameter("@SystemID", SqlDbType.VarChar, 500, u.DBValue(msSystemID), 0, 0)
			d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
			d.AddParameter("@ContactMethod", SqlDbType.TinyInt, 16, u.DBValue(miContactMethod), 0, 0)
			d.AddParameter("@AutoAssign", SqlDbType.TinyInt, 16, 0, 0, 0)
			d.AddParameter("@HourlyRate", SqlDbType.Money, 16, 0, 0, 0)
			d.AddParameter("@HourlyCost", SqlDbType.Money, 16, 0, 0, 0)
			d.AddParameter("@TimeApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@ExpenseApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(mlDepartmentKey, 0L), 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(mlOfficeKey, 0L), 0, 0)
			d.AddParameter("@RateLevel", SqlDbType.Int, 16, 1, 0, 0)
			d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(mlTimeZoneIndex), 0, 0)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptUserContactInsert")

			' Return values are checked only when the call itself raised no errors.
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then 'Dupe email error
						AppendError("There is already a user with the same User ID")
					End If
					mbAddMode = True
				Else
					' The new key has to be stored before UpdateAddress, because both the address
					' insert and the tUser update use mlUserKey.
					mlUserKey = d.GetParameterValue("@oIdentity")
					mbAddMode = False
					msStatus = "(Added)"

					UpdateAddress()

					GetData()
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Applies the address choice in three cases. For -1 it inserts a user-level address and keeps
	''' the new key. For a positive key it updates the address only when it is user-level and leaves
	''' company-level ones untouched. It then writes the final key onto tUser, or NULL when the key
	''' is 0.
	''' </summary>
	Private Sub UpdateAddress()
		If mlAddressKey = -1 Then
			'add new address
			d.RemoveParameters(False)
			d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
			d.AddParameter("@Entity", SqlDbType.VarChar, 50, LIST_tUser, 0, 0)
			d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlUserKey, 0, 0)
			d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName), 0, 0)
			d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
			d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
			d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
			d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
			d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
			d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
			d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptAddressInsert")

			' Replaces -1 with the real key so that the tUser update below never stores -1.
			mlAddressKey = d.GetIdentity("@oIdentity")
		ElseIf mlAddressKey > 0 Then
			'Is this a company level address or user level address?
			d.RemoveParameters(False)
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey, 0, 0)
			row = d.ExecuteDataRow("sptAddressGet")
			If d.Populated Then
				If Not IsDBNull(row("Entity")) Then 'user level so update
					d.RemoveParameters(False)
					d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey, 0, 0)
					d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
					d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
					d.AddParameter("@Entity", SqlDbType.VarChar, 50, LIST_tUser, 0, 0)
					d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlUserKey, 0, 0)
					d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName), 0, 0)
					d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
					d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
					d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
					d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
					d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
					d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
					d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
					d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)
					d.ExecNonQuery("sptAddressUpdate")
				End If
			End If
		End If

		'update the user record record
		d.RemoveParameters(False)

		' A key of 0 (default from company) is stored as NULL rather than 0.
		If mlAddressKey = 0 Then
			d.ExecNonQuery(CommandType.Text, "Update tUser Set AddressKey = NULL Where UserKey = " & mlUserKey, True)
		Else
			d.ExecNonQuery(CommandType.Text, "Update tUser Set AddressKey = " & mlAddressKey & " Where UserKey = " & mlUserKey, True)
		End If

	End Sub

	''' <summary>
	''' Deletes the contact through sptUserDelete. Each negative return names a reason the person is
	''' still referenced. If any message was added, a hint to set the employee inactive is appended
	''' and the record stays on screen in edit mode.
	''' </summary>
	Private Sub Delete()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", SqlDbType.Int, 16, mlUserKey, 0, 0)
		d.ExecNonQuery("sptUserDelete")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1 : AppendError("This person can not be deleted because they are the only remaining administrator")
					Case -2 : AppendError("This person can not be deleted because they are on an approval list for project files")
					Case -4 : AppendError("This person can not be deleted because they have added attachments")
					Case -5 : AppendError("This person can not be deleted because they have calendar events that they have created")
					Case -6 : AppendError("This person can not be deleted because they are listed as an attendee on meeting(s)")
					Case -7 : AppendError("This person can not be deleted because they are listed as the approver on a change order")
					Case -8 : AppendError("This person can not be deleted because they have contact activities tied to them")
					Case -9 : AppendError("This person can not be deleted because they have existing expense reports")
					Case -10 : AppendError("This person can not be deleted because they added or have files checked out of the digital asset system")
					Case -11 : AppendError("This person can not be deleted because they have added revisions to files")
					Case -12 : AppendError("This person can not be deleted because they have added forms to the system")
					Case -13 : AppendError("This person can not be deleted because they have attached files to a tracking form")
					Case -14 : AppendError("This person can not be deleted because they are listed as the approver or primary contact on a " & s.LangS("Client") & " invoice")
					Case -15 : AppendError("This person can not be deleted because they are either the contact or the account manager on a lead")
					Case -16 : AppendError("This person can not be deleted because they have added links to the system")
					Case -17 : AppendError("This person can not be deleted because they have added questions or replies to the system")
					Case -18 : AppendError("This person can not be deleted because they have been sent questions to answer")
					Case -19 : AppendError("This person can not be deleted because they are listed as the approver on purchase orders")
					Case -20 : AppendError("This person can not be deleted because they have created custom reports")
					Case -21 : AppendError("This person can not be deleted because they have existing timesheets")
					Case -22 : AppendError("This person can not be deleted because they are listed as the approver on a vendor invoice.")
					Case -23 : AppendError("This person can not be deleted because they are listed as the primary contact on an estimate.")
					Case -24 : AppendError("This person can not be deleted because they are listed as the internal approver on an estimate.")
				End Select

				If u.ErrorCount > 0 Then
					AppendError("You must set the employee to inactive to remove them from the system")
				End If

				mbAddMode = False
			Else ' Delete was successful

				' The custom field set is removed only after the user delete succeeded, using the
				' key read from the form.
				moCF.Delete(mlCustomFieldKey)

				' With the header shown the page returns to the list; without it the form is
				' cleared for a new entry.
				If bShowHeader Then
					Response.Redirect(msListingPage)
				Else
					ClearForm()
					mbAddMode = True
				End If

			End If
		End If
	End Sub

	Private Sub AssignToProjects()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		d.ExecNonQuery("sptUserAssignToAllProjects")
	End Sub

	''' <summary>
	''' Builds the mailing address options in this order: 0 for the company default, -1 for a new
	''' address, the company's addresses with no Entity, then this user's own addresses from
	''' UserAddressDD. The option matching mlAddressKey is marked selected.
	''' </summary>
	Protected Function DefaultAddressDD() As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
		d.AddParameter("@EntityKey", SqlDbType.Int, DBNull.Value)
		d.AddParameter("@Active", SqlDbType.TinyInt, 1)
		d.AddParameter("@AddressKey", SqlDbType.Int, u.DBValue(mlAddressKey, 0L))
		Dim sb As New Text.StringBuilder
		sb.Append("<option value='0'>Default from Company</option><option value='-1'>New Address for this contact</option>")
		sb.Append(u.DDBuildDropDown(d.ExecuteDataView("sptAddressGetList"), "AddressName", "AddressKey", True))
		sb.Append(UserAddressDD())

		Return u.DDSetSelected(sb.ToString, mlAddressKey)
	End Function

	''' <summary>
	''' Lists the addresses whose Entity is LIST_tUser and whose EntityKey is this user, for the
	''' same company; these are the addresses UpdateAddress creates and edits.
	''' </summary>
	Protected Function UserAddressDD() As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 50, LIST_tUser, 0, 0)
		d.AddParameter("@EntityKey", SqlDbType.Int, mlUserKey)
		d.AddParameter("@Active", SqlDbType.TinyInt, 1)
		d.AddParameter("@AddressKey", SqlDbType.Int, u.DBValue(mlAddressKey, 0L))
		Return u.DDBuildDropDown(d.ExecuteDataView("sptAddressGetList"), "AddressName", "AddressKey", False)
	End Function

	Protected Function SalutationDD() As String
		' The empty first option lets no salutation be chosen; the option values are the exact
		' strings stored in msSalutation.
		Dim sList As String = "<option value=''></option><option value='Mr.'>Mr.</option><option value='Mrs.'>Mrs.</option><option value='Miss'>Miss</option><option value='Ms.'>Ms.</option><option value='Dr.'>Dr.</option>"
		Return u.DDSetSelected(sList, msSalutation)
	End Function

	''' <summary>
	''' Builds one option per time zone, sorted by Win32TimeZoneComparer, using Index as the option
	''' value so the entry matching mlTimeZoneIndex is selected.
	''' </summary>
	Protected Function TimeZoneDD() As String

		Dim sList As String
		Dim rTimeZones() As GALTEVIO.Framework.Win32TimeZone = GALTEVIO.Framework.TimeZones.GetTimeZones
		Array.Sort(rTimeZones, New GALTEVIO.Framework.Win32TimeZoneComparer)

		For Each oTimeZone As GALTEVIO.Framework.Win32TimeZone In rTimeZones
			sList &= "<option value='" & oTimeZone.Index & "'>" & oTimeZone.DisplayName & "</option>"
		Next
		Return u.DDSetSelected(sList, mlTimeZoneIndex)
	End Function

	''' <summary>
	''' Points the custom field editor at the user's own field set when mlCustomFieldKey is set.
	''' Otherwise it looks up the "Contact" field set for the session company. It then loads the
	''' data, so callers must have read mlCustomFieldKey first.
	''' </summary>
	Private Sub LoadCF()

		moCF.Session = s

		If mlCustomFieldKey = 0 Then
			moCF.GetFieldSetKey("Contact", s.CompanyKey)
		Else
			moCF.ObjectFieldSetKey = (mlCustomFieldKey)
		End If

		moCF.GetData()

	End Sub

	Private Sub UpdateCF()
		'Update the custom field key in the tUserContact record.
		Dim bAddNew As Boolean
		' The check happens before UpdateDatabase because that call sets ObjectFieldSetKey. For
		' example, a key of 0 that becomes 57 after saving is written to tUser, while a contact
		' already holding 57 needs no write.
		If mlCustomFieldKey = 0 Then bAddNew = True
		moCF.UpdateDatabase()

		mlCustomFieldKey = moCF.ObjectFieldSetKey

		If bAddNew Then
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "Update tUser Set CustomFieldKey = " & mlCustomFieldKey & " Where UserKey = " & mlUserKey, True)
		End If

	End Sub

End Class
End Namespace
