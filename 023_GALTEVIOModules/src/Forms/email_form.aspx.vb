' Renders a read-only summary of one form record as an e-mail body. Page_Load reads the user,
' company, action and form keys, and stops without loading anything when a key is zero or the user
' belongs to another company. Otherwise it loads the form row and then its definition, renders the
' custom fields for display, and builds links back to the form and its project. GetData must run
' before GetFormDefData because the definition lookup uses the FormDefKey that GetData reads.
' Every helper shares the inherited data object d and its parameter list, so each one clears the
' parameters before adding its own.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports WJFramework
Imports GALTEVIO.Framework.Controls

Namespace Forms
Partial Class email_form
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Set first from the query and then replaced by the value in the loaded row.
	''' </summary>
	Protected mlFormKey As Long
	Protected mlFormDefKey As Long
	Protected mlUserKey As Long
	Protected mlCompanyKey As Long
	''' <summary>
	''' Values 1 to 3 choose msMessage; any other value leaves the message empty.
	''' </summary>
	Protected miAction As Short
	Protected miLinkSource As Short

	Protected tblTime As HtmlTable
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected ProjectList As GALTEVIO.Framework.Controls.DataGrid
	Protected DayList As GALTEVIO.Framework.Controls.DataGrid
	Protected msEditLink As String
	Protected msEditLink2 As String
	Protected msMessage As String
	Protected msFormHeader As String
	Protected mlProjectKey As Long
	Protected mlTaskKey As Long

	Protected mlFormNumber As Long
	Protected mlAuthor As Long
	''' <summary>
	''' Dates are kept as strings, and a null column becomes "".
	''' </summary>
	Protected mdteDateCreated As String
	Protected mdteDateClosed As String
	Protected mlAssignedTo As Long
	Protected msSubject As String
	Protected mdteDueDate As String
	''' <summary>
	''' Values 1 to 3 map to High, Medium and Low in msPriority; any other value leaves msPriority
	''' unset.
	''' </summary>
	Protected miPriority As Integer
	Protected mlCustomFieldKey As Long
	Protected mlContactCompanyKey As Long
	Protected msProjectNumber As String
	Protected msTaskID As String
	Protected msAuthorName As String
	Protected msContactCompanyName As String
	Protected msAssignedUser As String
	Protected msFormDefName As String
	Protected msFormName As String
	Protected msFormPrefix As String
	Protected msDescription As String
	Protected miWorkingLevel As Integer
	Protected miFormType As Integer
	Protected miActive As Integer
	Protected miOnlyAuthorCanClose As Integer
	Protected miOnlyAuthorEditDate As Integer
	Protected miOnlyAuthOrAssignCanEdit As Integer
	Protected miNotifyAssignee As Integer
	Protected miNotifyAuthorOnClose As Integer
	Protected miNotifyAuthorOnUpdate As Integer
	Protected miOnlyAuthorEdit As Integer
	Protected msDisplayColor As String

	''' <summary>
	''' Shared by Page_Load, LoadCF and UpdateCF; Session must be set on it before GetData is
	''' called.
	''' </summary>
	Private moCF As New GALTEVIO.Framework.Controls.CustomFields
	Protected msCustomFields As String
	Protected mlFieldSetKey As Long
	Protected mbAllowEdit As Boolean
	Protected Attachments As GALTEVIO.Framework.Controls.DataGrid
	Protected tblAttachments As HtmlTable
	Protected msLinks As String = ""

	Protected miCompleted As Short
	Protected mbFormClosed As Boolean
	Protected miCurrentCompleted As Short

	Protected msPriority As String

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

		' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
		' keys are read from that link alone, never from a plain query string or a post.
		If IsPostBack Then Exit Sub
		DualModeQS = False
		' A blank value becomes 0, so a missing key fails the check below.
		mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
		mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
		miAction = CShort(u.OverrideBlank(QS("Action", False), 0, ""))
		mlFormKey = u.OverrideBlank(QS("FormKey", False), 0, "")

		' On this early exit every field keeps its default, so the page renders with empty values.
		If mlUserKey = 0 Or mlCompanyKey = 0 Or mlFormKey = 0 Then
			Exit Sub
		End If

		' Loading the user fills s.CompanyKey, which is then compared with the company key passed
		' in.
		s.Load("user", mlUserKey, False)
		If (mlCompanyKey <> s.CompanyKey) Then
			Exit Sub
		End If

		Select Case miAction
			Case 1
				msMessage = "This form has been updated"
			Case 2
				msMessage = "This form has been completed"
			Case 3
				msMessage = "This form has been reopened"
		End Select

		' The theme and style sheet come from the loaded user's session, and the company key goes
		' into the style URL.
		mlTheme = s.Theme
		msStyle = "../styles.aspx?CK=" & s.CompanyKey

		GetData()
		GetFormDefData()

		' Only the form's own field set key is used here, so a form whose CustomFieldKey is 0
		' loads no form-specific field set.
		moCF.Session = s
		moCF.ObjectFieldSetKey = mlCustomFieldKey
		moCF.GetData()
		msCustomFields = moCF.RenderForDisplay(s, False)

		' The link opens the mobile portal with the form detail page as its content and carries
		' both keys, so the detail page can open the right form and definition.
		msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../forms/form_detail.aspx&FormKey=" & mlFormKey & "&FormDefKey=" & mlFormDefKey, False)

		msEditLink2 = ""
		' msEditLink2 stays "" when the form has no project, so no project link is rendered.
		If mlProjectKey > 0 Then
			msEditLink2 = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "ActionID=pmProjectEdit&ActionKey=" & mlProjectKey, False)
			msEditLink2 = "<a href=""" & msEditLink2 & """ >Click here to open the project in Evrebex</a>"
		End If


	End Sub

	Private Sub GetData()

		d.RemoveParameters(False)
		d.AddParameter("@FormKey", mlFormKey, 0, 0)
		row = d.ExecuteDataRow("sptFormGet")
		' When no row comes back, mlFormDefKey stays at its previous value, which is 0 on a normal
		' request, and GetFormDefData then looks up that key.
		If d.Populated = False Then
			Exit Sub
		End If

		mlFormKey = u.OverrideNull(row("FormKey"), 0)
		mlFormDefKey = u.OverrideNull(row("FormDefKey"), 0)
		msProjectNumber = u.OverrideNull(row("ProjectNumber"))
		msTaskID = u.OverrideNull(row("TaskID"))

		mlFormNumber = u.OverrideNull(row("FormNumber"), 0)
		mlAuthor = u.OverrideNull(row("Author"), 0)
		msAuthorName = u.OverrideNull(row("AuthorName"))
		mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
		mdteDateClosed = u.OverrideNull(row("DateClosed"), "")
		mlAssignedTo = u.OverrideNull(row("AssignedTo"), 0)
		msSubject = u.OverrideNull(row("Subject"), "")
		mdteDueDate = u.OverrideNull(row("DueDate"), "")
		miPriority = u.OverrideNull(row("Priority"), 0)
		mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
		mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
		mlContactCompanyKey = u.OverrideNull(row("ContactCompanyKey"), 0)

		msContactCompanyName = u.OverrideNull(row("ContactCompanyName"), "")
		msAssignedUser = u.OverrideNull(row("AssignedUserName"), "")

		Select Case miPriority
			Case 1
				msPriority = "High"
			Case 2
				msPriority = "Medium"
			Case 3
				msPriority = "Low"
		End Select


	End Sub

	Private Sub GetFormDefData()
		d.RemoveParameters(False)
		' This call passes an explicit SqlDbType, unlike the other AddParameter calls in this
		' file.
		d.AddParameter("@FormDefKey", SqlDbType.Int, mlFormDefKey)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		row = d.ExecuteDataRow("sptFormDefGetDetails")
		' Both a missing row and an unpopulated result leave every definition field at its
		' default.
		If row Is Nothing = True Then
			Exit Sub
		End If
		If d.Populated Then
			msFormName = u.OverrideNull(row("FormName"), "")
			msFormPrefix = u.OverrideNull(row("FormPrefix"), "")
			msDescription = u.OverrideNull(row("Description"), "")
			miWorkingLevel = u.OverrideNull(row("WorkingLevel"), 0)
			miFormType = u.OverrideNull(row("FormType"), 0)
			miActive = u.OverrideNull(row("Active"), 0)
			miOnlyAuthorCanClose = u.OverrideNull(row("OnlyAuthorCanClose"), 0)
			miOnlyAuthorEditDate = u.OverrideNull(row("OnlyAuthorEditDate"), 0)
			miOnlyAuthOrAssignCanEdit = u.OverrideNull(row("OnlyAuthOrAssignCanEdit"), 0)
			miNotifyAssignee = u.OverrideNull(row("NotifyAssignee"), 0)
			miNotifyAuthorOnClose = u.OverrideNull(row("NotifyAuthorOnClose"), 0)
			miNotifyAuthorOnUpdate = u.OverrideNull(row("NotifyAuthorOnUpdate"), 0)
			miOnlyAuthorEdit = u.OverrideNull(row("OnlyAuthorEdit"), 0)
			mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)
		End If

	End Sub

	''' <summary>
	''' Binds the form's attachment list. The grid receives the form and definition keys as page
	''' variables, the Delete item is removed unless mbAllowEdit is set, and the table is hidden
	''' when the query returns no rows.
	''' </summary>
	Private Sub GetAttachments()

		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", "Forms", 0, 0)
		d.AddParameter("@EntityKey", mlFormKey, 0, 0)

		Attachments.PageVariables.Add("FormKey", mlFormKey)
		Attachments.PageVariables.Add("FormDefKey", mlFormDefKey)
		Attachments.Theme = mlTheme
		Attachments.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
		If Not mbAllowEdit Then Attachments.RemoveItem("Delete")
		Attachments.DataBind()

		tblAttachments.Visible = d.Populated

	End Sub

	''' <summary>
	''' A form with no custom field set of its own falls back to the definition's FieldSetKey, so
	''' GetFormDefData must run before this method.
	''' </summary>
	Private Sub LoadCF()
		moCF.Session = s
		If mlCustomFieldKey = 0 Then
			moCF.FieldSetKey = mlFieldSetKey
		Else
			moCF.ObjectFieldSetKey = mlCustomFieldKey
		End If
		moCF.GetData()
	End Sub

	''' <summary>
	''' For a form with CustomFieldKey 0, a successful UpdateFromForm gives it an ObjectFieldSetKey
	''' such as 57, and the tForm row is updated to 57 so that later loads find that field set. A
	''' nonzero key causes no table write, and a failed update appends the control's error string to
	''' the page errors.
	''' </summary>
	Private Sub UpdateCF()
		Dim blnNeedCFUpdate As Boolean

		If mlCustomFieldKey = 0 Then
			blnNeedCFUpdate = True
		End If
		If moCF.UpdateFromForm(False, True) = True Then
			mlCustomFieldKey = moCF.ObjectFieldSetKey
			If blnNeedCFUpdate Then
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "Update tForm Set CustomFieldKey = " & mlCustomFieldKey & " Where FormKey = " & mlFormKey, True)
			End If
		Else
			Me.AppendError(moCF.ErrorString)
		End If
	End Sub

End Class
End Namespace
