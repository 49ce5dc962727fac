' Edits one form definition for the current company. It loads a row keyed by the FormDefKey query
' value, saves it through insert or update stored procedures, and maintains two pick lists: the
' custom fields in the form's field set, and the security groups given access to the form. Between
' postbacks, state travels in hidden fields and in posted pipe-delimited key and name lists, which
' ReadForm loads before Page_Load acts on the pressed command. On a first save, Insert obtains the
' new key, InsertFieldSet creates a field set owned by it, and GetData reloads the row so
' FieldSetKey is known before the lists are rewritten. The Protected functions build option HTML
' from whatever values Page_Load leaves in the fields.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Forms
Public Class formdef_detail
  Inherits GALTEVIO.Framework.Page

  Protected mlFormDefKey As Long
  Protected msFormName As String
  Protected msFormPrefix As String
  Protected msDescription As String
  Protected miWorkingLevel As Integer
  Protected miActive As Integer
  Protected miFormType As Integer
  Protected miOnlyAuthorCanClose As Integer
  Protected miOnlyAuthorEditDate As Integer
  Protected miOnlyAuthOrAssignCanEdit As Integer
  Protected miNotifyAssignee As Integer
  Protected miNotifyAuthorOnClose As Integer
  Protected miNotifyAuthorOnUpdate As Integer
  Protected miOnlyAuthorEdit As Integer
  Protected msDisplayColor As String

  Private msAE As String = "Forms"
  ''' <summary>
  ''' Filled only by GetData from the stored row; ReadForm never posts it back, so on a postback it
  ''' stays 0 unless GetData runs in that request.
  ''' </summary>
  Protected mlFieldSetKey As Long
  Protected mlOwnerEntityKey As Long
  Protected msAssociatedEntity As String = "Forms"
  Protected msFieldSetName As String
  Protected miUniqueNumbers As Int16
  Private msSelectedKeys As String
  Private msSelectedNames As String
  Private msSelectedKeysSG As String
  Private msSelectedNamesSG As String

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'This placeholder declaration is required by the Web Form Designer.
  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  ''' <summary>
  ''' Every request rebuilds the field values, either from the database and defaults on first load
  ''' or from the posted form, before the tab bar, buttons and hidden fields are rendered from them.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here
    InitPage("formuse", "")
    SetFocus("FormName")
    msListingPage = "formdef.aspx"


    If Not IsPostBack Then

      ' A missing or blank key becomes 0, which selects add mode below.
      mlFormDefKey = u.OverrideBlank(QS("FormDefKey", False), 0, "")

      If mlFormDefKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        mbAddMode = False
      End If


    Else
      ' Must run before the Select so the posted key, mode and field values are in place for
      ' whichever command runs.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          If mbAddMode Then
            ' Insert sets mlFormDefKey from the new identity, and InsertFieldSet passes that key
            ' as the owner of the new field set.
            Insert()
            If u.ErrorCount = 0 Then
              InsertFieldSet()
              ' Reloading the row loads mlFieldSetKey. UpdateSelected skips its work while that
              ' key is 0.
              GetData()
            End If
          Else
            ' On success Update calls GetData itself, which also loads mlFieldSetKey. If Update
            ' stops early, the key stays 0 and the field list is left untouched.
            Update()
          End If

          If u.ErrorCount = 0 Then
            ' Both list rewrites run only when no error was recorded, so a failed validation never
            ' clears the stored field or group assignments.
            UpdateSelected()
            UpdateSelectedSG()
          End If

        Case "New"
          ClearForm()
          mbAddMode = True

        Case "Cancel"
          Cancel()

        Case "Delete"
          Delete()

        Case "DefineFields"
          ' The return label, page, entity and key let the custom fields page link back to this
          ' form. The key must be nonzero, which is why the Define Fields action is offered only
          ' outside add mode.
          Dim sLink As String = u.BuildLink("../customfields/custom_fields.aspx", "AE=Forms&OEK=" & s.CompanyKey & _
          "&ReturnLabel=Form Properties" & _
          "&ReturnPage=../forms/formdef_detail.aspx" & _
          "&ReturnEntity=Forms" & _
          "&ReturnKey=" & mlFormDefKey, False)
          Response.Redirect(sLink)

      End Select

    End If

    With ctlFormTabs
      .Theme = CType(mlTheme, Short)
      .CCSection = CCSection.Admin
      .AddCrumb("Define Forms", msListingPage)
      .AddCrumb("Define Form Properties", "")
      ' A new form has no key yet, so the Define Fields action would have nothing to return to.
      If Not mbAddMode Then
        .AddAction("Define Fields", "Submit('DefineFields');", "#")
      End If
    End With

    With ctlFormButtons
      .AddStandardButtons(mbAddMode, False)
      .StatusMsg = msStatus
    End With
    AddSecondButton()

    ' These hidden fields are read back by ReadForm on the next postback. Without them the page
    ' would lose its mode and key.
    AddField("AddMode", mbAddMode)
    AddField("FormDefKey", mlFormDefKey)


  End Sub

  ''' <summary>
  ''' Resets every field to its new-form default. Long keys assigned Nothing become 0, and the
  ''' dropdowns start on Project, Workflow and active, with assignee and close notifications turned
  ''' on.
  ''' </summary>
  Private Sub ClearForm()

    mlFormDefKey = Nothing
    mlFieldSetKey = Nothing
    msFormName = Nothing
    msFormPrefix = Nothing
    msDescription = Nothing
    miWorkingLevel = 2
    miActive = 1
    miFormType = 1
    miOnlyAuthorCanClose = 0
    miOnlyAuthorEditDate = 0
    miOnlyAuthOrAssignCanEdit = 0
    miNotifyAssignee = 1
    miNotifyAuthorOnClose = 1
    miNotifyAuthorOnUpdate = 0
    miUniqueNumbers = 0
    miOnlyAuthorEdit = 0
    msDisplayColor = Nothing

    ' Empty lists make the postback branches of SelectedDD and SelectedDDSG render no options.
    msSelectedKeys = ""
    msSelectedNames = ""
    msSelectedKeysSG = ""
    msSelectedNamesSG = ""

  End Sub

  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    ' Blank posted values fall back to 0, False or an empty string, so unchecked boxes read as 0.
    mlFormDefKey = u.OverrideBlank(Request.Form("FormDefKey"), 0, "")
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

    msFormName = u.OverrideBlank(Request.Form("FormName"), "")
    msFormPrefix = u.OverrideBlank(Request.Form("FormPrefix"), "")
    msDescription = u.OverrideBlank(Request.Form("Description"), "")
    miWorkingLevel = u.OverrideBlank(Request.Form("WorkingLevel"), 0, "")
    miActive = u.OverrideBlank(Request.Form("Active"), 0, "")
    miFormType = u.OverrideBlank(Request.Form("FormType"), 0, "")
    miOnlyAuthorCanClose = u.OverrideBlank(Request.Form("OnlyAuthorCanClose"), 0, "")
    miOnlyAuthorEditDate = u.OverrideBlank(Request.Form("OnlyAuthorEditDate"), 0, "")
    miOnlyAuthOrAssignCanEdit = u.OverrideBlank(Request.Form("OnlyAuthOrAssignCanEdit"), 0, "")
    miNotifyAssignee = u.OverrideBlank(Request.Form("NotifyAssignee"), 0, "")
    miNotifyAuthorOnClose = u.OverrideBlank(Request.Form("NotifyAuthorOnClose"), 0, "")
    miNotifyAuthorOnUpdate = u.OverrideBlank(Request.Form("NotifyAuthorOnUpdate"), 0, "")
    miUniqueNumbers = u.OverrideBlank(Request.Form("UniqueNumbers"), 0, "")
    miOnlyAuthorEdit = u.OverrideBlank(Request.Form("OnlyAuthorEdit"), 0, "")
    msDisplayColor = u.OverrideBlank(Request.Form("DisplayColor"), "")

    ' Each pair holds matching pipe-delimited lists of keys and display names for the two
    ' drag-and-drop lists.
    msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
    msSelectedNames = u.OverrideBlank(Request.Form("SelectedNames"))
    msSelectedKeysSG = u.OverrideBlank(Request.Form("SelectedKeysSG"))
    msSelectedNamesSG = u.OverrideBlank(Request.Form("SelectedNamesSG"))
  End Sub

  ''' <summary>
  ''' Every check runs before the count is tested, so all missing values are reported together and
  ''' not only the first one.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    u.Required(msFormName, "A Form Name is required")
    u.Required(msFormPrefix, "A Form Prefix is required")
    u.Required(miWorkingLevel, "A Working Level is required")
    u.Required(miFormType, "A Form Type is required")

    If u.ErrorCount > 0 Then Return False
    Return True

  End Function

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Loads one row by mlFormDefKey. If the procedure finds nothing, the page falls back to blank
  ''' defaults and shows the data layer's errors.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@FormDefKey", SqlDbType.Int, 16, mlFormDefKey, 0, 0)

    row = d.ExecuteDataRow("sptFormDefGet")

    If d.Populated Then
      ' This is the only place mlFieldSetKey is set from stored data. SelectedDD and
      ' UpdateSelected depend on it.
      mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)

      msFormName = u.OverrideNull(row("FormName"), "")
      msFormPrefix = u.OverrideNull(row("FormPrefix"), "")
      msDescription = u.OverrideNull(row("Description"), "")
      miWorkingLevel = u.OverrideNull(row("WorkingLevel"), 0)
      miActive = u.OverrideNull(row("Active"), 0)
      miFormType = u.OverrideNull(row("FormType"), 0)
      miOnlyAuthorCanClose = u.OverrideNull(row("OnlyAuthorCanClose"), 0)
      miOnlyAuthorEditDate = u.OverrideNull(row("OnlyAuthorEditDate"), 0)
      miOnlyAuthOrAssignCanEdit = u.OverrideNull(row("OnlyAuthOrAssignCanEdit"), 0)
      miNotifyAssignee = u.OverrideNull(row("NotifyAssignee"), 0)
      miNotifyAuthorOnClose = u.OverrideNull(row("NotifyAuthorOnClose"), 0)
      miNotifyAuthorOnUpdate = u.OverrideNull(row("NotifyAuthorOnUpdate"), 0)
      miUniqueNumbers = u.OverrideNull(row("UniqueNumbers"), 0)
      miOnlyAuthorEdit = u.OverrideNull(row("OnlyAuthorEdit"), 0)
      msDisplayColor = u.OverrideNull(row("DisplayColor"), "")
    Else
      ClearForm()
      msErrors = d.ErrorsHTML
    End If

  End Sub

  Private Sub Update()

    ' When validation fails, the method returns without touching the database, and the recorded
    ' errors stop Page_Load from rewriting the lists.
    If Not ValidateForm() Then Exit Sub

    d.RemoveParameters(False)
    d.AddParameter("@FormDefKey", SqlDbType.Int, 16, u.DBValue(mlFormDefKey), 0, 0)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
    d.AddParameter("@FormName", SqlDbType.VarChar, 100, u.DBValue(msFormName), 0, 0)
    d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, u.DBValue(msFormPrefix), 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription), 0, 0)
    d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
    d.AddParameter("@OnlyAuthorCanClose", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorCanClose), 0, 0)
    d.AddParameter("@OnlyAuthorEditDate", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorEditDate), 0, 0)
    d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthOrAssignCanEdit), 0, 0)
    d.AddParameter("@NotifyAssignee", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAssignee), 0, 0)
    d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAuthorOnClose), 0, 0)
    d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAuthorOnUpdate), 0, 0)
    d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorEdit), 0, 0)
    d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, u.DBValue(msDisplayColor), 0, 0)
    d.AddParameter("@UniqueNumbers", SqlDbType.TinyInt, 16, u.DBValue(miUniqueNumbers), 0, 0)
    d.ExecNonQuery("sptFormDefUpdate")

    ' Only a data layer error or a return of -1 adds a message. On success GetData reloads the row
    ' so the page shows what was stored.
    If d.ErrorCount > 0 Or d.ReturnValue < 0 Then
      If d.ErrorCount > 0 Or d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
    Else
      mbAddMode = False
      msStatus = "(Updated)"
      GetData()
    End If

  End Sub

  Private Sub Insert()
    If Not ValidateForm() Then Exit Sub

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
    d.AddParameter("@FormName", SqlDbType.VarChar, 100, u.DBValue(msFormName), 0, 0)
    d.AddParameter("@FormPrefix", SqlDbType.VarChar, 10, u.DBValue(msFormPrefix), 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription), 0, 0)
    d.AddParameter("@WorkingLevel", SqlDbType.SmallInt, 16, u.DBValue(miWorkingLevel), 0, 0)
    d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
    d.AddParameter("@FormType", SqlDbType.TinyInt, 16, u.DBValue(miFormType), 0, 0)
    d.AddParameter("@OnlyAuthorCanClose", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorCanClose), 0, 0)
    d.AddParameter("@OnlyAuthorEditDate", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorEditDate), 0, 0)
    d.AddParameter("@OnlyAuthOrAssignCanEdit", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthOrAssignCanEdit), 0, 0)
    d.AddParameter("@NotifyAssignee", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAssignee), 0, 0)
    d.AddParameter("@NotifyAuthorOnClose", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAuthorOnClose), 0, 0)
    d.AddParameter("@NotifyAuthorOnUpdate", SqlDbType.TinyInt, 16, u.DBValue(miNotifyAuthorOnUpdate), 0, 0)
    d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorEdit), 0, 0)
    d.AddParameter("@DisplayColor", SqlDbType.VarChar, 20, u.DBValue(msDisplayColor), 0, 0)
    d.AddParameter("@UniqueNumbers", SqlDbType.TinyInt, 16, u.DBValue(miUniqueNumbers), 0, 0)
    d.AddIdentity("@oIdentity")

    d.ExecNonQuery("sptFormDefInsert")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        ' Only -1 produces a message. Other negative values leave the page in add mode silently.
        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
        mbAddMode = True
      Else
        ' Becomes the key posted back in the FormDefKey hidden field, so the next Save takes the
        ' update path.
        mlFormDefKey = d.GetParameterValue("@oIdentity")
        mbAddMode = False
        msStatus = "(Added)"
      End If
    End If

  End Sub

  ''' <summary>
  ''' On success, redirects to the listing page. A return of -1 means forms based on this definition
  ''' still exist, and the page stays in edit mode with the message shown.
  ''' </summary>
  Private Sub Delete()

    d.RemoveParameters(False)
    d.AddParameter("@FormDefKey", mlFormDefKey, 0, 0)
    d.ExecNonQuery("sptFormDefDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then u.ErrorAdd("This form def can not be deleted because there are existing form")
        mbAddMode = False
      Else
        Response.Redirect(msListingPage)
      End If
    End If

  End Sub

  ' DragNDrop:  DragNDrop functions

  Protected Function AvailableDD() As String

    ' Offers every active field definition owned by the company for this entity, whether or not it
    ' is already selected.
    d.RemoveParameters(False)
    d.AddParameter("@OwnerEntityKey", s.CompanyKey, 0, 0)
    d.AddParameter("@AssociatedEntity", msAE, 0, 0)
    d.AddParameter("@Active", 1, 0, 0)

    Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey", False)

  End Function


  ''' <summary>
  ''' On first load, the selected list comes from the stored field set. On a postback it is rebuilt
  ''' from the posted lists, so the user's unsaved arrangement survives a failed save.
  ''' </summary>
  Protected Function SelectedDD() As String

    If Not IsPostBack Then

      d.RemoveParameters(False)
      d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
      Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetFieldGet"), "FieldName", "FieldDefKey", False)

    Else

      ' Names are matched to keys by position. For example, keys "12|7|" and names "Name|Date|"
      ' give two options, and the trailing empty entry is skipped.
      Dim sKeys() As String = Split(msSelectedKeys, "|")
      Dim sValues() As String = Split(msSelectedNames, "|")
      Dim sOutput As String = ""
      Dim iLoop As Short

      For iLoop = 0 To UBound(sKeys)
        If sKeys(iLoop).Length > 0 Then
          ' Both parts are HTML-encoded because they come straight from the posted form.
          sOutput = sOutput & "<option value='" & Server.HtmlEncode(sKeys(iLoop)) & "'>" & Server.HtmlEncode(sValues(iLoop)) & "</option>"
        End If
      Next
      Return sOutput

    End If

  End Function

  ' DragNDrop: Update selected rows
  Private Sub UpdateSelected()
    ' Rewrites the field set only when a field set key has been loaded. All existing members are
    ' deleted first, then the posted order is inserted.
    If u.ErrorCount = 0 And mlFieldSetKey > 0 Then
      Dim sKeys() As String
      Dim iLoop As Long

      d.RemoveParameters(False)
      d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
      ' The delete runs before the emptiness check, so posting an empty list removes every field
      ' from the set.
      d.ExecNonQuery("spCF_tFieldSetFieldDelete")

      Dim sSelectedKeys As String = u.OverrideBlank(Request.Form("SelectedKeys"))
      If sSelectedKeys.Trim.Length = 0 Then Exit Sub
      sKeys = Split(sSelectedKeys, "|")


      For iLoop = 0 To UBound(sKeys)
        If sKeys(iLoop).Length > 0 Then
          ' The display order is the position in the posted list plus one, counting empty entries.
          ' For example, "12||7" stores field 12 at order 1 and field 7 at order 3.
          Call InsertField(sKeys(iLoop), iLoop + 1)
        End If
      Next

    End If

  End Sub

  ' DragNDrop: InsertField:  Add a field to this field set
  Private Sub InsertField(ByVal FieldDefKey As Long, ByVal DisplayOrder As Long)

    d.RemoveParameters(False)
    d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
    d.AddParameter("@FieldDefKey", FieldDefKey, 0, 0)
    d.AddParameter("@DisplayOrder", DisplayOrder, 0, 0)
    d.ExecNonQuery("spCF_tFieldSetFieldInsert")

  End Sub

  ''' <summary>
  ''' Creates the field set owned by the new form definition. Its identity is not read here; GetData
  ''' picks up the key afterwards from the form definition row.
  ''' </summary>
  Private Sub InsertFieldSet()

    d.RemoveParameters(False)
    d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, u.DBValue(mlFormDefKey), 0, 0)
    d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "Forms", 0, 0)
    d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, "Forms", 0, 0)
    d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    d.AddIdentity("@oIdentity")

    d.ExecNonQuery("spCF_tFieldSetInsert")

  End Sub

  ''' <summary>
  ''' Lists every active security group in the company as candidates for access.
  ''' </summary>
  Protected Function AvailableDDSG() As String

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@Active", 1, 0, 0)
    Return u.DDBuildDropDown(d.ExecuteDataView("sptSecurityGroupGetCompanyList"), "GroupName", "SecurityGroupKey", False)

  End Function

  ''' <summary>
  ''' Mirrors SelectedDD: on first load it shows the groups assigned to this form, and on a postback
  ''' it shows the posted SG lists.
  ''' </summary>
  Protected Function SelectedDDSG() As String

    If Not IsPostBack Then

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.AddParameter("@Entity", "tFormDef", 0, 0)
      d.AddParameter("@EntityKey", mlFormDefKey, 0, 0)

      Return u.DDBuildDropDown(d.ExecuteDataView("sptSecurityAccessGetAssigned"), "GroupName", "SecurityGroupKey", False)

    Else

      Dim sKeys() As String = Split(msSelectedKeysSG, "|")
      Dim sValues() As String = Split(msSelectedNamesSG, "|")
      Dim sOutput As String = ""
      Dim iLoop As Short

      For iLoop = 0 To UBound(sKeys)
        If sKeys(iLoop).Length > 0 Then
          sOutput = sOutput & "<option value='" & Server.HtmlEncode(sKeys(iLoop)) & "'>" & Server.HtmlEncode(sValues(iLoop)) & "</option>"
        End If
      Next

      Return sOutput

    End If

  End Function

  ''' <summary>
  ''' Replaces the groups with access to this form: every assignment is deleted, then each nonempty
  ''' posted key is inserted. Unlike UpdateSelected, it does not wait for a field set key and stores
  ''' no order.
  ''' </summary>
  Private Sub UpdateSelectedSG()

    If u.ErrorCount = 0 Then
      Dim sKeys() As String
      Dim iLoop As Long

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.AddParameter("@Entity", "tFormDef", 0, 0)
      d.AddParameter("@EntityKey", mlFormDefKey, 0, 0)
      ' As with the field list, an empty posted list leaves the form with no assigned groups.
      d.ExecNonQuery("sptSecurityAccessDeleteEntity")

      Dim sSelectedKeys As String = u.OverrideBlank(Request.Form("SelectedKeysSG"))
      If sSelectedKeys.Trim.Length = 0 Then Exit Sub
      sKeys = Split(sSelectedKeys, "|")


      For iLoop = 0 To UBound(sKeys)
        If sKeys(iLoop).Length > 0 Then
          Call InsertFieldSG(sKeys(iLoop))
        End If
      Next

    End If

  End Sub

  ' DragNDrop: InsertFieldSG:  Give a security group access to this form
  Private Sub InsertFieldSG(ByVal SecurityGroupKey As Long)

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@Entity", "tFormDef", 0, 0)
    d.AddParameter("@EntityKey", mlFormDefKey, 0, 0)
    d.AddParameter("@SecurityGroupKey", SecurityGroupKey, 0, 0)
    d.ExecNonQuery("sptSecurityAccessInsert")

  End Sub

  ''' <summary>
  ''' DDSetSelected receives the current level so the matching option is preselected. A new form
  ''' shows Project, because ClearForm sets the level to 2.
  ''' </summary>
  Protected Function WorkingLevelDD() As String
    Dim sOutput As String = ""

    sOutput = sOutput + "<option value=1>Company</option>"
    sOutput = sOutput + "<option value=2>Project</option>"

    Return u.DDSetSelected(sOutput, miWorkingLevel)
  End Function

  ''' <summary>
  ''' A new form starts on Workflow, because ClearForm sets the type to 1.
  ''' </summary>
  Protected Function FormTypeDD() As String
    Dim sOutput As String = ""


    sOutput = sOutput + "<option value=1>Workflow</option>"
    sOutput = sOutput + "<option value=2>Static</option>"

    Return u.DDSetSelected(sOutput, miFormType)
  End Function

  ''' <summary>
  ''' The option values are the color codes stored in DisplayColor, a parameter limited to 20
  ''' characters, and msDisplayColor selects the matching option.
  ''' </summary>
  Protected Function DisplayColorDD() As String
    Dim sOutput As String = ""

    sOutput = sOutput + "<option value='#FFFFFF'>White</option>"
    sOutput = sOutput + "<option value='#66FF33'>Green</option>"
    sOutput = sOutput + "<option value='#ffff33'>Yellow</option>"
    sOutput = sOutput + "<option value='#66cccc'>Blue</option>"
    sOutput = sOutput + "<option value='#ccffff'>Light Blue</option>"
    sOutput = sOutput + "<option value='#9999ff'>Lavender</option>"
    sOutput = sOutput + "<option value='#00cc00'>Dark Green</option>"
    sOutput = sOutput + "<option value='#ff33ff'>Pink</option>"
    sOutput = sOutput + "<option value='#ffcc00'>Orange</option>"

    Return u.DDSetSelected(sOutput, msDisplayColor)

  End Function

End Class
End Namespace
