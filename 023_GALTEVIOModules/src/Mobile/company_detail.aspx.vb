' Drives a mobile page for viewing and editing one company record, including its default address,
' parent company, custom fields and contact database assignments. A first request loads the
' company from the CompanyKey query value through GetData and LoadCF. Each postback rebuilds the
' page state from posted form values through ReadForm, and then dispatches on the pressed command
' button. Hidden fields written at the end of Page_Load carry the key, mode and parent values into
' the next postback. Both before any command runs and when loading, company and address records
' whose OwnerCompanyKey differs from the session company send the user back to company.aspx.
Imports System.Web.UI
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common

Namespace Mobile
	Public Class company_detail
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Zero on a first request or postback means no company was given, and the page redirects
		''' to company_add.aspx instead of loading.
		''' </summary>
		Protected mlCompanyKey As Int64
		Protected msCompanyName As String
		Protected msVendorID As String
		Protected msAddress1 As String
		Protected msAddress2 As String
		Protected msAddress3 As String
		Protected msCity As String
		Protected msState As String
		Protected msPostalCode As String
		Protected msCountry As String
		Protected mlPrimaryContact As Int64
		Protected miVendor As Integer
		Protected mlDefaultExpenseAccountKey As Int64
		Protected miParentCompany As Short
		Protected mlParentCompanyKey As Int64
		Protected msParentCompanyName As String
		Protected msWebSite As String
		Protected mlOwnerCompanyKey As Int64
		Protected msPhone As String
		Protected msFax As String
		Protected miActive As Integer
		Protected mlCompanyTypeKey As Int64
		Protected msComments As String
		Protected miVendorDownloaded As Integer
		Protected mdteDateAdded As String
		Protected mdteDateUpdated As String
		Protected msDefaultExpenseAccountNumber As String
		Protected tblLinkCompany As HtmlControls.HtmlTable
		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected mlCustomFieldKey As Int64
		Protected msCustomFields As String
		Protected mlContactOwnerKey As Int64
		''' <summary>
		''' Holds the custom field set for this company; LoadCF must point it at a set key before
		''' GetData, RenderForInput or UpdateFromForm are used.
		''' </summary>
		Protected moCF As New GALTEVIO.Framework.Controls.CustomFields


		''' <summary>
		''' Pipe-separated contact database keys posted from the form; UpdateDatabases replaces the
		''' company's assignments with exactly this list.
		''' </summary>
		Protected msSelectedKeys As String
		''' <summary>
		''' Comes from the ShowHeader query value, defaulting to True; decides whether Cancel and a
		''' successful Delete return to the listing page and whether the Edit Notes button appears.
		''' </summary>
		Protected bShowHeader As Boolean

		Protected msAddressName As String
		''' <summary>
		''' A value of -1 is the "Add a New Address" option from DefaultAddressDD; zero means no
		''' default address.
		''' </summary>
		Protected mlDefaultAddressKey As Int64
		''' <summary>
		''' Built at the very end of Page_Load, after any Save or Refresh, so DefaultAddressDD lists
		''' the company's current addresses.
		''' </summary>
		Protected sDDAddresses As String

		Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			UsingCalendar = True
			DualModeQS = True
			InitPage("admincontact", "")
			moCF.Session = s
			SetFocus("CompanyName")

			' Later steps read this flag, so it is set before any command runs.
			bShowHeader = u.OverrideBlank(QS("ShowHeader"), True)
            MobileHeader.Visible = bShowHeader
            MobileHeader.s = s

            msListingPage = "contacts.aspx"
			tblLinkCompany.Visible = False
			If Not IsPostBack Then
				mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
				If mlCompanyKey = 0 Then
					Response.Redirect("company_add.aspx")
				Else
					GetData()
					mbAddMode = False
				End If
				' Custom fields are loaded after GetData so that mlCustomFieldKey holds the stored
				' set key rather than zero.
				LoadCF()
			Else
				ReadForm()
				If mlCompanyKey = 0 Then
					Response.Redirect("company_add.aspx")
				End If
				If Not BelongsToOwnerCompany() Then Response.Redirect("company.aspx") 'Stop people from changing contacts of other front end companies
				If mlDefaultAddressKey > 0 AndAlso Not AddressBelongsToOwnerCompany() Then Response.Redirect("company.aspx") 'Nor loading or saving their addresses
				' The ownership checks run before LoadCF and before any command, so no custom
				' fields or data of another owner company are loaded or written.
				LoadCF()
				Select Case msCommandButton
					Case "Save"
						Update()
						' ValidateForm already calls UpdateCF when validation fails, which raises
						' ErrorCount, so this guard keeps custom fields from being saved twice on
						' that path.
						If u.ErrorCount = 0 Then
							UpdateCF()
						End If
					Case "New"
						Response.Redirect("company_add.aspx")
					Case "Cancel"
						Cancel()
					Case "Delete"
						Delete()
					Case "ChangeType"
					Case "Add A Note"
					Case "SelectCompany"
						' The parent picker posts only the key, so the name is looked up again for
						' display.
						msParentCompanyName = f.GetCompanyName(mlParentCompanyKey)
					Case "RemoveCompany"
						mlParentCompanyKey = 0
						msParentCompanyName = ""
					Case "ChangeParentSetting"
					Case "RefreshParent"
						' Picking "Add a New Address" (-1) blanks the address inputs so a new
						' address can be typed; any other key fills them from that stored address.
						If mlDefaultAddressKey = -1 Then
							ClearAddressForm()
						Else
							GetAddressData()
						End If
						mbAddMode = False
				End Select
			End If
			' Rendered after the command runs so that saved or reloaded custom field values are
			' what the form shows.
			msCustomFields = moCF.RenderForInput()

			With ctlFormButtons
				If s.Right("cm_editcontacts") Then
					.AddButton("Cancel")
					If bShowHeader Then
						If Not mbAddMode Then .AddButton("Edit Notes", "Notes", "Button", "EditCNotes();")
					End If
				End If
			End With

			AddSecondButton()
			' These hidden fields round-trip state that ReadForm and the Page_Load checks rely on
			' in the next postback.
			AddField("ShowHeader", CStr(bShowHeader))
			AddField("AddMode", CStr(mbAddMode))
			AddField("CompanyKey", CStr(mlCompanyKey))
			AddField("CustomFieldKey", CStr(mlCustomFieldKey))
			AddField("ParentCompanyKey", CStr(mlParentCompanyKey))
			AddField("ParentCompanyName", msParentCompanyName)

			sDDAddresses = f.GetAddressDD(-999, mlCompanyKey, "", "", 0, False)
		End Sub

		''' <summary>
		''' Returns False only when the company row exists and its OwnerCompanyKey (null read as 0)
		''' differs from the session company; a missing row returns True.
		''' </summary>
		Private Function BelongsToOwnerCompany() As Boolean
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
			row = d.ExecuteDataRow("sptCompanyGet")
			If d.Populated Then
				If u.OverrideNull(row.Item("OwnerCompanyKey"), 0) <> s.CompanyKey Then Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Same rule as BelongsToOwnerCompany, applied to the posted default address; Page_Load
		''' calls it only for keys above zero, so the -1 new-address choice is never looked up.
		''' </summary>
		Private Function AddressBelongsToOwnerCompany() As Boolean
			d.RemoveParameters()
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlDefaultAddressKey)
			row = d.ExecuteDataRow("sptAddressGet")
			If d.Populated Then
				If u.OverrideNull(row.Item("OwnerCompanyKey"), 0) <> s.CompanyKey Then Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Fills the address inputs from one stored address; when no row comes back the inputs are
		''' cleared and the data layer's errors are shown.
		''' </summary>
		Private Sub GetAddressData()
			d.RemoveParameters()
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlDefaultAddressKey)
			row = d.ExecuteDataRow("sptAddressGet")
			If d.Populated Then
				msAddressName = u.OverrideNull(row.Item("AddressName"), "")
				msAddress1 = u.OverrideNull(row.Item("Address1"), "")
				msAddress2 = u.OverrideNull(row.Item("Address2"), "")
				msAddress3 = u.OverrideNull(row.Item("Address3"), "")
				msCity = u.OverrideNull(row.Item("City"), "")
				msState = u.OverrideNull(row.Item("State"), "")
				msCountry = u.OverrideNull(row.Item("Country"), "")
				mlDefaultAddressKey = u.OverrideNull(row.Item("AddressKey"), "")
				msPostalCode = u.OverrideNull(row.Item("PostalCode"), "")
			Else
				ClearAddressForm()
				msErrors = d.ErrorsHTML()
			End If
		End Sub

		''' <summary>
		''' Copies every posted input into the page fields, using empty strings or zero for blanks;
		''' ContactOwnerKey falls back to the current user when blank.
		''' </summary>
		Private Sub ReadForm()
			GetButton("Save")
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
			mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0)
			msCompanyName = u.OverrideBlank(Request.Form("CompanyName"), "")
			msVendorID = u.OverrideBlank(Request.Form("VendorID"), "")

			msAddressName = u.OverrideBlank(Request.Form("AddressName"), "")
			msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
			msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
			msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
			msCity = u.OverrideBlank(Request.Form("City"), "")
			msState = u.OverrideBlank(Request.Form("State"), "")
			msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
			msCountry = u.OverrideBlank(Request.Form("Country"), "")
			miParentCompany = u.CheckBoxDBVal(Request.Form("ParentCompany"))
			mlParentCompanyKey = u.OverrideBlank(Request.Form("ParentCompanyKey"), 0)
			msParentCompanyName = u.OverrideBlank(Request.Form("ParentCompanyName"), "")

			mlPrimaryContact = u.OverrideBlank(Request.Form("PrimaryContact"), 0)
			msWebSite = u.OverrideBlank(Request.Form("WebSite"), "")
			msPhone = u.OverrideBlank(Request.Form("Phone"), "")
			msFax = u.OverrideBlank(Request.Form("Fax"), "")
			miActive = u.CheckBoxDBVal([Request].Form("Active"))
			mlCompanyTypeKey = u.OverrideBlank(Request.Form("CompanyTypeKey"), 0)
			msComments = u.OverrideBlank(Request.Form("Comments"), "")
			mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
			msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"), "")
			mlContactOwnerKey = u.OverrideBlank(Request.Form("ContactOwnerKey"), s.UserKey)
			miParentCompany = u.CheckBoxDBVal(Request.Form("ParentCompany"))
			msParentCompanyName = u.OverrideBlank(Request.Form("ParentCompanyName"), "")
			mlParentCompanyKey = u.OverrideBlank(Request.Form("ParentCompanyKey"), 0)

			mlDefaultAddressKey = u.OverrideBlank(Request.Form("DefaultAddressKey"), 0)
		End Sub

		Private Sub ClearAddressForm()
			msAddressName = Nothing
			msAddress1 = Nothing
			msAddress2 = Nothing
			msAddress3 = Nothing
			msCity = Nothing
			msState = Nothing
			msPostalCode = Nothing
			msCountry = Nothing
		End Sub

		''' <summary>
		''' An address name is required as soon as any address part is filled in, e.g. a City of
		''' "Leeds" with every other address input blank still needs AddressName.
		''' </summary>
		Private Function ValidateForm() As Boolean
			' Basic Validation
			u.Required(msCompanyName, "A Company Name is required")
			If msAddress1.Length > 0 Or msAddress2.Length > 0 Or msAddress3.Length > 0 Or msCity.Length > 0 Or msState.Length > 0 Or msCountry.Length > 0 Or msPostalCode.Length > 0 Then
				u.Required(msAddressName, "An Address Name is required")
			End If
			If u.ErrorCount > 0 Then
				' Custom field input is still stored even when the main form fails validation, so
				' those entries are not lost.
				UpdateCF()
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' With the header shown, Cancel leaves for the listing page; without it, the page stays
		''' and reloads the stored values, discarding the posted edits.
		''' </summary>
		Private Sub Cancel()
			If bShowHeader Then
				Response.Redirect(msListingPage)
			Else
				GetData()
			End If
		End Sub

		''' <summary>
		''' Reads the company together with its default address, whose columns carry a D prefix; if
		''' no row is found, the page fields keep their current values.
		''' </summary>
		Private Sub GetData()
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
			row = d.ExecuteDataRow("sptCompanyGet")
			If d.Populated Then
				mlCompanyKey = u.OverrideNull(row.Item("CompanyKey"), 0)
				msCompanyName = u.OverrideNull(row.Item("CompanyName"), "")
				msVendorID = u.OverrideNull(row.Item("CustomerID"), "")
				msAddress1 = u.OverrideNull(row.Item("DAddress1"), "")
				msAddress2 = u.OverrideNull(row.Item("DAddress2"), "")
				msAddress3 = u.OverrideNull(row.Item("DAddress3"), "")
				msCity = u.OverrideNull(row.Item("DCity"), "")
				msState = u.OverrideNull(row.Item("DState"), "")
				msPostalCode = u.OverrideNull(row.Item("DPostalCode"), "")
				msCountry = u.OverrideNull(row.Item("DCountry"), "")
				mlPrimaryContact = u.OverrideNull(row.Item("PrimaryContact"), 0)
				msWebSite = u.OverrideNull(row.Item("WebSite"), "")
				msPhone = u.OverrideNull(row.Item("Phone"), "")
				msFax = u.OverrideNull(row.Item("Fax"), "")
				miActive = u.OverrideNull(row.Item("Active"), 0)
				mlCompanyTypeKey = u.OverrideNull(row.Item("CompanyTypeKey"), 0)
				msComments = u.OverrideNull(row.Item("Comments"), "")
				mdteDateAdded = u.OverrideNull(row.Item("DateAdded"), "")
				mdteDateUpdated = u.OverrideNull(row.Item("DateUpdated"), "")
				mlCustomFieldKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
				mlContactOwnerKey = u.OverrideNull(row.Item("ContactOwnerKey"), s.UserKey)
				If u.OverrideNull(row.Item("OwnerCompanyKey"), 0) <> s.CompanyKey Then Response.Redirect("company.aspx") 'Stop people from looking at contacts of other front end companies
				miParentCompany = u.OverrideNull(row.Item("ParentCompany"), 0)
				mlParentCompanyKey = u.OverrideNull(row.Item("ParentCompanyKey"), 0)
				' The parent name is looked up only for a real parent key; otherwise
				' msParentCompanyName keeps whatever value it already had.
				If mlParentCompanyKey > 0 Then
					msParentCompanyName = f.GetCompanyName(mlParentCompanyKey)
				End If
				msAddressName = u.OverrideNull(row.Item("DAddressName"), "")
				mlDefaultAddressKey = u.OverrideNull(row.Item("DefaultAddressKey"), 0)
			End If
		End Sub

		''' <summary>
		''' Saves company details and the default address in one stored procedure call; negative
		''' return values are business rule refusals, not data layer errors.
		''' </summary>
		Private Sub Update()
			If ValidateForm() Then
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
				d.AddParameter("@CompanyName", SqlDbType.VarChar, 200, u.DBValue(msCompanyName))
				d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1))
				d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2))
				d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3))
				d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity))
				d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState))
				d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode))
				d.AddParameter("@Country", SqlDbType.VarChar, 100, u.DBValue(msCountry))
				d.AddParameter("@PrimaryContact", SqlDbType.Int, 16, u.DBValue(mlPrimaryContact))
				d.AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(msWebSite))
				d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(msPhone))
				d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(msFax))
				d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))
				d.AddParameter("@CompanyTypeKey", SqlDbType.Int, 16, u.DBValue(mlCompanyTypeKey))
				d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(msComments))
				d.AddParameter("@ParentCompany", SqlDbType.TinyInt, 16, miParentCompany)
				d.AddParameter("@ParentCompanyKey", SqlDbType.Int, 16, u.DBValue(mlParentCompanyKey, 0))
				d.AddParameter("@ContactOwnerKey", SqlDbType.Int, 16, u.DBValue(mlContactOwnerKey))
				d.AddParameter("@DefaultAddressKey", SqlDbType.Int, 16, u.DBValue(mlDefaultAddressKey, 0))
				d.AddParameter("@AddressName", SqlDbType.VarChar, 250, u.DBValue(msAddressName))
				d.ExecNonQuery("sptCompanyUpdateInfo")
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -2
							u.ErrorAdd("You can not unselect this company as a parent company because it has child companies linked to it")
							' The checkbox is forced back on so the form shows the parent flag
							' that is still stored.
							miParentCompany = 1
						Case -1
							u.ErrorAdd("You can not select a non parent company as a parent company")
					End Select
				Else
					mbAddMode = False
					ctlFormButtons.Updated()
					' Reloading after a save shows the stored values, such as a default address
					' key assigned for a newly typed address, before the database assignments are
					' rewritten.
					GetData()
					UpdateDatabases()
				End If
			End If
		End Sub

		''' <summary>
		''' A negative return value keeps the user on the page with a message; any other outcome
		''' leaves the page, to the listing page when the header is shown or to company_add.aspx
		''' otherwise.
		''' </summary>
		Private Sub Delete()
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
			d.ExecNonQuery("sptCompanyDelete")
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -1
							AppendError("The record could not be deleted because there are contacts with dependent information")
						Case Else
							' Every negative code other than -1 is shown with the code itself in
							' front of the message, e.g. "-3 The record could not be deleted...".
							AppendError(d.ReturnValue & " The record could not be deleted because it is tied to transactions or projects")
					End Select
					mbAddMode = False
				Else
					If bShowHeader Then
						Response.Redirect(msListingPage)
					Else
						Response.Redirect("company_add.aspx")
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Deletes all assignments for the company first, then inserts one per positive key, so
		''' "3|7||0" leaves assignments 3 and 7, and an empty list leaves none.
		''' </summary>
		Private Sub UpdateDatabases()
			Dim asKeys() As String = Split(msSelectedKeys, "|")
			Dim lKey As Int64
			Dim sKey As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
			d.ExecNonQuery("sptContactDatabaseAssignmentDelete")
			For Each sKey In asKeys
				lKey = u.OverrideBlank(sKey, 0)
				If lKey > 0 Then
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
					d.AddParameter("@ContactDatabaseKey", SqlDbType.Int, lKey)
					d.ExecNonQuery("sptContactDatabaseAssignmentInsert")
				End If
			Next sKey
		End Sub

		''' <summary>
		''' Lists users of the edited company, not the session company, with the current primary
		''' contact selected.
		''' </summary>
		Protected Function PrimaryContactDD() As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
			d.AddParameter("@UserKey", mlPrimaryContact)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spUserGetForCompany"), "UserName", "UserKey"), mlPrimaryContact)
		End Function

		Protected Function CompanyTypeDD() As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptCompanyTypeGetList"), "CompanyTypeName", "CompanyTypeKey"), mlCompanyTypeKey)
		End Function

		''' <summary>
		''' All contact databases of the session company; GetAssignedDD lists those already linked
		''' to the edited company, and the selected list posts back as SelectedKeys.
		''' </summary>
		Protected Function GetAvailableDD() As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			Return u.DDBuildDropDown(d.ExecuteDataView("sptContactDatabaseGetList"), "DatabaseName", "ContactDatabaseKey", True)
		End Function

		Protected Function GetAssignedDD() As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
			Return u.DDBuildDropDown(d.ExecuteDataView("sptContactDatabaseAssignmentGetList"), "DatabaseName", "ContactDatabaseKey", False)
		End Function

		''' <summary>
		''' Unlike PrimaryContactDD, this lists users of the session company, since the owner is one
		''' of its users.
		''' </summary>
		Protected Function ContactOwnerDD() As String
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@UserKey", mlContactOwnerKey)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spUserGetForCompany"), "UserName", "UserKey"), mlContactOwnerKey)
		End Function

		''' <summary>
		''' The -1 option sits first so the user can start a new address; Page_Load treats -1 as
		''' "clear the address form" on RefreshParent.
		''' </summary>
		Protected Function DefaultAddressDD() As String
			Dim sDD As String
			sDD = "<option value='-1'>Add a New Address</option>"
			sDD = sDD & sDDAddresses
			Return u.DDSetSelected(sDD, mlDefaultAddressKey)
		End Function

		''' <summary>
		''' A company with no custom field set yet uses the session company's "Company" field set;
		''' otherwise its own stored set is loaded.
		''' </summary>
		Private Sub LoadCF()
			moCF.Session = s
			If mlCustomFieldKey = 0 Then
				moCF.GetFieldSetKey("Company", s.CompanyKey)
			Else
				moCF.ObjectFieldSetKey = mlCustomFieldKey
			End If
			moCF.GetData()
		End Sub

		''' <summary>
		''' When the company had no set before, UpdateFromForm creates one, and its new key is
		''' written to tCompany so later loads use it; a failed update only appends the error text.
		''' </summary>
		Private Sub UpdateCF()
			Dim bAddMode As Boolean
			If mlCustomFieldKey = 0 Then
				bAddMode = True
			End If
			If moCF.UpdateFromForm(, True) Then
				mlCustomFieldKey = moCF.ObjectFieldSetKey
				If bAddMode Then
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, "Update tCompany Set CustomFieldKey = " & mlCustomFieldKey & " Where CompanyKey = " & mlCompanyKey, True)
				End If
			Else
				AppendError(moCF.ErrorString)
			End If
		End Sub

	End Class
End Namespace
