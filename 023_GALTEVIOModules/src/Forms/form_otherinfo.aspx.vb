' Lets a user manage which people are subscribed to notifications for one form. Page_Load reads
' the form and form-definition keys, loads the definition's settings and the form's author, then
' on a Save postback replaces the form's subscriber list with the posted pipe-separated keys.
' Saving and mbAllowEdit share one rule: allowed when OnlyAuthorEdit is 0 or the current user is
' the author. The markup calls PeopleGroupDD, GetAvailableDD and GetAssignedDD to render the
' pickers; the assigned list comes from the database on first load and from the posted values
' afterwards.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace Forms
Partial Class form_otherinfo
  Inherits Framework.Page

  Protected mlFormKey As Int64
  Protected mlFormDefKey As Int64
  Protected mlFormNumber As Int64
  Protected mlAuthor As Int64
  Protected mdteDateCreated As String
  Protected mdteDateClosed As String
  Protected mlAssignedTo As Int64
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
  Protected mbAllowEdit As Boolean
  Protected msSelectedKeys As String
  Private msSelectedNames As String
  ''' <summary>
  ''' Chooses which candidate list GetAvailableDD builds; on non-Cancel postbacks it is replaced by
  ''' the posted PeopleGroup field, falling back to Employees.
  ''' </summary>
  Private msPeopleGroup As String = "Employees"

  <DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here
    InitPage("formuse")

    mlFormKey = u.OverrideBlank(QS("FormKey"), 0, "")
    mlFormDefKey = u.OverrideBlank(QS("FormDefKey"), 0, "")
    ' GetFormDefData redirects here when no definition row comes back, so this must be set before
    ' that call.
    msListingPage = u.BuildLink("form_detail.aspx", "FormKey=" & mlFormKey & "&FormDefKey=" & mlFormDefKey)

    GetFormDefData()
    GetData()

    ' A missing or zero FormDefKey sends the user back to the form list.
    If mlFormDefKey = 0 Then
      Response.Redirect("formlist.aspx")
    End If

    If IsPostBack Then
      GetButton("Save")

      'Process Buttons
      If msCommandButton = "Cancel" Then
        GetFormDefData()

      Else
        ' Read before Save is handled so that the pickers redisplay what the user had chosen.
        msPeopleGroup = u.OverrideBlank(Request.Form("PeopleGroup"), "Employees")
        msSelectedKeys = Trim(u.OverrideBlank(Request.Form("SelectedKeys")))
        msSelectedNames = Trim(u.OverrideBlank(Request.Form("SelectedNames")))

        'Process Buttons
        Select Case msCommandButton
          Case "Save"
            ' With OnlyAuthorEdit = 1 and an author key of 42, only user 42 can save; with 0
            ' anyone can.
            If miOnlyAuthorEdit = 0 Or (miOnlyAuthorEdit = 1 And mlAuthor = s.UserKey) Then
              InsertFields()
            End If
        End Select
      End If
    End If

    If miOnlyAuthorEdit = 0 Or (miOnlyAuthorEdit = 1 And mlAuthor = s.UserKey) Then
      mbAllowEdit = True
    Else
      mbAllowEdit = False
    End If

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = Framework.Controls.CCSection.Staff
      .AddCrumb("Edit Form", "")

      .AddTab(msFormName, u.BuildLink("form_detail.aspx", "FormDefKey=" & mlFormDefKey & "&FormKey=" & mlFormKey), 80)
      .AddSelectedTab("Notifications", 80)
    End With

    ctlFormButtons.AddStandardButtons(True)

    AddSecondButton()
    ' These hidden fields make the posted form carry the current mode and keys.
    AddField("AddMode", mbAddMode)
    AddField("FormKey", mlFormKey)
    AddField("FormDefKey", mlFormDefKey)

  End Sub

  Private Sub GetData()

    d.RemoveParameters()
    d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)
    row = d.ExecuteDataRow("sptFormGet")

    If d.Populated Then
      mlFormNumber = u.OverrideNull(row("FormNumber"), 0)
      mlAuthor = u.OverrideNull(row("Author"), 0)
      mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
      mdteDateClosed = u.OverrideNull(row("DateClosed"), "")
      mlAssignedTo = u.OverrideNull(row("AssignedTo"), 0)
    End If
  End Sub

  ''' <summary>
  ''' Replace-all save: every existing subscription for the form is deleted first, then one row is
  ''' inserted per non-blank key, so an empty SelectedKeys clears all subscribers. For example,
  ''' "12|7||" inserts 12 and 7 and skips the empty pieces.
  ''' </summary>
  Function InsertFields() As Boolean
    InsertFields = True

    DeleteFields()

    If Len(Trim(Request.Form("SelectedKeys"))) = 0 Then
      InsertFields = True
      Exit Function
    End If

    Dim s As Object = Split(Request.Form("SelectedKeys"), "|")
    For i As Object = 0 To UBound(s)
      If Len(Trim(s(i))) > 0 Then
        InsertField(s(i))
      End If
    Next

  End Function


  Function DeleteFields()
    d.RemoveParameters()
    d.AddParameter("@FormKey", mlFormKey)
    d.ExecNonQuery("sptFormDeleteSubscriptions")
  End Function


  ''' <summary>
  ''' Each key arrives as a string piece and is converted to Int64 at the call, so a non-numeric
  ''' piece fails here.
  ''' </summary>
  Function InsertField(UserKey As Int64)

    d.RemoveParameters()
    d.AddParameter("@FormKey", mlFormKey)
    d.AddParameter("@UserKey", UserKey)
    d.ExecNonQuery("sptFormInsertSubscriptions")

  End Function

  ''' <summary>
  ''' Loads the definition's settings for the current user and redirects to msListingPage when no
  ''' row comes back. Null flags become 0, so a null OnlyAuthorEdit means anyone may edit.
  ''' </summary>
  Private Sub GetFormDefData()

    d.RemoveParameters()
    d.AddParameter("@FormDefKey", SqlDbType.Int, mlFormDefKey)
    d.AddParameter("@UserKey", s.UserKey)
    row = d.ExecuteDataRow("sptFormDefGetDetails")
    If row Is Nothing Then
      Response.Redirect(msListingPage)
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
    End If

  End Sub

  ''' <summary>
  ''' Marks the option matching msPeopleGroup as selected, so the picker keeps the posted choice.
  ''' </summary>
  Protected Function PeopleGroupDD() As String
    Return u.DDSetSelected("<option value='Employees'>Employees</option>" _
                         & "<option value='Contacts'>Contacts</option>", msPeopleGroup)

  End Function

  Protected Function GetAvailableDD()
    If msPeopleGroup = "Employees" Then
      Return GetNames(1)
    ElseIf msPeopleGroup = "Contacts" Then
      Return GetNames(2)
    Else
      Return GetNames(1)
    End If
  End Function

  ''' <summary>
  ''' Builds option markup from the UserName and UserKey columns of the list for the logged-in
  ''' company and user.
  ''' </summary>
  Private Function GetNames(lType As Int16) As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
    d.AddParameter("@UserKey", s.UserKey)
    d.AddParameter("@Type", lType)
    Dim dv As DataView = d.ExecuteDataView("sptCalendarGetAvailableList")

    Return u.DDBuildDropDown(dv, "UserName", "UserKey", False)

  End Function

  ''' <summary>
  ''' On postback the list is rebuilt from the posted keys and names, which must line up index by
  ''' index: keys "5|9" with names "A|B" give two options valued 5 and 9.
  ''' </summary>
  Protected Function GetAssignedDD() As String
    Dim sSet As String
    If Not IsPostBack Then
      d.RemoveParameters()
      d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)

      Return u.DDBuildDropDown(d.ExecuteDataView("sptFormGetSubscriptions"), "UserFullName", "UserKey", False)

    Else
      Dim sKey() As String = Split(msSelectedKeys, "|")
      Dim sKey2() As String = Split(msSelectedNames, "|")
      Dim p As Short

      sSet = ""
      ' The Do ... Loop While 1 = 0 body runs once per index, so Exit Do skips an empty key and
      ' moves to the next one. Both values are HTML-encoded before being put into the markup.
      For p = 0 To UBound(sKey) : Do
          If sKey(p).Length = 0 Then Exit Do

          sSet &= "<option value='" & System.Web.HttpUtility.HtmlEncode(sKey(p)) & "'>" & System.Web.HttpUtility.HtmlEncode(sKey2(p)) & "</option>"
        Loop While 1 = 0 : Next p

      Return sSet
    End If

  End Function


End Class

End Namespace
