' Edits the ordered approval steps attached to one entity record, which the query string names by
' Entity and EntityKey, and lists that entity's existing steps beside the form. On first load the
' page either moves a step up or down, blanks the form for a new step, or loads one step by
' ApprovalStepDefKey. On postback it reads the posted form and dispatches on the command button to
' insert, update, delete or cancel. After a successful save, the step's assigned users are
' rewritten from a pipe-delimited key list and the form is cleared for the next addition. The
' member fields carry form state between reading, validation, the stored-procedure calls and the
' Protected functions that return option HTML for the drop-down lists.
Option Explicit On
Imports System.Web.mail
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls


Namespace Admin
  Public Class requestdef_approval
    Inherits Framework.Page
    Protected mlApprovalStepDefKey As Long
    Protected mlCompanyKey As Long
    Protected msEntity As String
    Protected mlEntityKey As Long
    Protected msSubject As String
    Protected mlDisplayOrder As Long
    ''' <summary>
    ''' Step kind, using the ActionDD option values: 2 is Approve and 3 is Notify. It decides which
    ''' table rows are shown and which values ReadForm forces.
    ''' </summary>
    Protected miAction As Integer
    Protected msInstructions As String
    Protected miEnableRouting As Short
    Protected miAllApprove As Short
    ''' <summary>
    ''' Days allowed for the step. ClearForm sets it to 1 and a null column loads as 1, while
    ''' ReadForm sets it to 0 for Notify steps.
    ''' </summary>
    Protected mlDaysToApprove As Short
    ''' <summary>
    ''' Pipe-delimited user keys posted from the selected list, paired by position with
    ''' msSelectedNames. SelectedDD uses both to rebuild that list on postback.
    ''' </summary>
    Protected msSelectedKeys As String
    Protected msSelectedNames As String
    ''' <summary>
    ''' Only ReadForm sets this, so it is empty on first load and AvailableDD then lists employees.
    ''' </summary>
    Private msPeopleGroup As String
    Protected trEnableRouting As System.Web.UI.HtmlControls.HtmlTableRow
    Protected trRequireAll As System.Web.UI.HtmlControls.HtmlTableRow
    Protected trDaysToApprove As System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Filled by GetRequestInfo and shown in the breadcrumb.
    ''' </summary>
    Protected msRequestName As String
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region


    ''' <summary>
    ''' The keys are read from the query string before anything else, because the listing link,
    ''' GetRequestInfo and the tabs all need EntityKey.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      InitPage("adminsetup_projrequest", "")

      '  Determine the Action and the ListKey... these must be known before 
      '  we can write the javascripts on the page.
      '  
      msEntity = u.OverrideBlank(QS("Entity", False))
      ' Blank keys become 0. EntityKey is also passed as RequestDefKey to the sibling tabs and to
      ' GetRequestInfo.
      mlEntityKey = u.OverrideBlank(QS("EntityKey", False), 0, "")
      mlApprovalStepDefKey = u.OverrideBlank(QS("ApprovalStepDefKey", False), 0, "")

      ' The listing link points back to this page with only the entity. Cancel and a successful
      ' Delete therefore reload it with no step selected.
      msListingPage = u.BuildLink("requestdef_approval.aspx", "Entity=" & msEntity & "&EntityKey=" & mlEntityKey, False)

      ' Runs on every request, before ReadForm, so the name is looked up with the query-string
      ' EntityKey.
      GetRequestInfo()

      If Not IsPostBack Then
        ' For Up and Down the step is only reordered. Neither ClearForm nor GetData runs, so the
        ' form fields keep their initial values.
        Select Case u.OverrideBlank(QS("Action", False))
          Case "Up"
            MoveUp()
          Case "Down"
            MoveDown()
          Case Else
            If mlApprovalStepDefKey = 0 Then
              ClearForm()
              mbAddMode = True
            Else
              GetData()
              mbAddMode = False
            End If
        End Select
      Else
        ' ReadForm also restores mbAddMode from the hidden AddMode field, and that choice decides
        ' between Insert and Update below.
        ReadForm()

        '  Test the Command Button and take the requested action
        '  
        Select Case msCommandButton
          Case "Save"
            If mbAddMode Then
              Insert()
            Else
              Update()
            End If

            ' UpdateSelected needs a valid mlApprovalStepDefKey, which Insert sets from
            ' @oIdentity. It therefore runs only after the step itself saved without errors.
            If u.ErrorCount = 0 Then UpdateSelected()

            ' After a successful save the form is cleared, so the page comes back ready to add
            ' another step, and the saved step appears only in the list.
            If u.ErrorCount = 0 Then
              ClearForm()
              mbAddMode = True
            End If

          Case "Add"
            ClearForm()
            mbAddMode = True

          Case "Cancel"
            Cancel()

          Case "Delete"
            Delete()

          ' ChangePeople and ChangeType deliberately do nothing. The page re-renders from the
          ' posted values, so AvailableDD uses the new PeopleGroup and SelectedDD keeps the posted
          ' selection.
          Case "ChangePeople"

          Case "ChangeType"

          ' Any other button value, including an empty one, falls through to Update, which
          ' validates first.
          Case Else
            Update()
        End Select
      End If

      '
      ' Form Buttons - create these before the page gets populated
      '  
      With ctlFormButtons
        .AddButton("  Save  ")
        .AddButton("  Cancel  ")

        ' Add and Delete are offered only while an existing step is being edited.
        If Not mbAddMode Then
          .AddButton("  Add  ")
          .AddButton("  Delete  ")
        End If
      End With

      ' Set visibilty of 'Overall days to approve', 'Enable routing' and 'Require All to approve' 
      Select Case miAction
        ' For Approve steps, Require All is hidden when routing is on: EnableRouting 1 hides the
        ' row and 0 shows it. When miAction is 0 on a cleared form, neither case runs and the rows
        ' keep their markup visibility.
        Case 2
          trDaysToApprove.Visible = True
          trEnableRouting.Visible = True
          If miEnableRouting = 1 Then
            trRequireAll.Visible = False
          Else
            trRequireAll.Visible = True
          End If

        Case 3
          trDaysToApprove.Visible = False
          trEnableRouting.Visible = False
          trRequireAll.Visible = False
      End Select

      '  Form Tabs - set the tabs on top of the page
      '  
      With ctlFormTabs
        .Theme = mlTheme
        .CCSection = Framework.Controls.CCSection.Admin
        .AddCrumb("Project Request Definitions", "requestdef.aspx")
        .AddCrumb("Define Request (" & msRequestName & ")", "")
        .AddTab("Basic Info", u.BuildLink("requestdef_detail.aspx", "RequestDefKey=" & mlEntityKey, False), 80, False)
        .AddTab("Specifications", u.BuildLink("requestdef_specs.aspx", "RequestDefKey=" & mlEntityKey, False), 80, False)
        .AddSelectedTab("Approval Process", 80)
      End With

      ' List Box
      '
      d.RemoveParameters(False)
      d.AddParameter("@Entity", msEntity, 0, 0)
      d.AddParameter("@EntityKey", mlEntityKey, 0, 0)

      ' Lists every step of this entity. PageList is bound by the DataBind call that follows.
      PageList.DataSource = d.ExecuteDataView("sptApprovalStepDefGetList")

      ' Page-wide DataBind comes after all state is settled, so binding expressions in the markup
      ' see the final field values.
      DataBind()


      'Second Button
      AddSecondButton()

      ' Add Fields to the page
      '
      AddField("Entity", msEntity)
      ' Hidden fields carry the entity, the step key and the mode into the next postback, where
      ' ReadForm reads them back; AddMode is written as True or False.
      AddField("EntityKey", CStr(mlEntityKey))
      AddField("ApprovalStepDefKey", CStr(mlApprovalStepDefKey))
      AddField("AddMode", CStr(mbAddMode))

    End Sub

    ''' <summary>
    ''' Defaults for a new step: AllApprove 1, DaysToApprove 1, routing off, no users selected.
    ''' </summary>
    Private Sub ClearForm()

      '  Clears all variables that represent form fields.
      '
      mlApprovalStepDefKey = 0
      msSubject = Nothing
      mlDisplayOrder = 0
      miAction = 0
      msInstructions = Nothing
      miEnableRouting = 0
      miAllApprove = 1
      mlDaysToApprove = 1
      msSelectedKeys = ""
      msSelectedNames = ""

    End Sub

    Private Sub ReadForm()

      GetButton("Save", "CommandButton")
      ' A blank AddMode field becomes False, which makes a Save run Update.
      mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

      mlCompanyKey = s.CompanyKey
      msEntity = u.OverrideBlank(Request("Entity"), "")
      mlEntityKey = u.OverrideBlank(Request.Form("EntityKey"), 0, "")
      msSubject = u.OverrideBlank(Request("Subject"), "")
      mlDisplayOrder = u.OverrideBlank(Request.Form("DisplayOrder"), 0, "")
      miAction = u.OverrideBlank(Request.Form("Action"), 0, "")
      msInstructions = u.OverrideBlank(Request("Instructions"), "")
      miEnableRouting = u.CheckBoxDBVal(Request.Form("EnableRouting"))
      miAllApprove = u.CheckBoxDBVal(Request.Form("AllApprove"))
      msPeopleGroup = u.OverrideBlank(Request("PeopleGroup"), "")
      msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
      msSelectedNames = u.OverrideBlank(Request.Form("SelectedNames"))
      mlDaysToApprove = u.OverrideBlank(Request.Form("DaysToApprove"), 1, "The number of days to approve is not numeric")

      ' Notify steps hide these rows, so whatever the checkboxes posted is replaced with
      ' AllApprove 1, routing 0 and 0 days.
      If miAction = 3 Then
        miAllApprove = 1
        miEnableRouting = 0
        mlDaysToApprove = 0
      End If
    End Sub

    ''' <summary>
    ''' Requires a Subject and rejects negative days. It returns False when u.ErrorCount is above
    ''' zero after these checks.
    ''' </summary>
    Private Function ValidateForm() As Boolean

      u.Required(msSubject, "A Subject is required")
      If mlDaysToApprove < 0 Then u.ErrorAdd("The number of days to approve is not numeric")

      If u.ErrorCount > 0 Then Return False Else Return True

    End Function

    Private Sub Cancel()

      Response.Redirect(msListingPage)

    End Sub

    ''' <summary>
    ''' Loads one step into the fields. If no row comes back, it clears the form and shows the data
    ''' layer's errors. Assigned users are not loaded here; SelectedDD fetches them on first load.
    ''' </summary>
    Private Sub GetData()

      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, mlApprovalStepDefKey, 0, 0)
      row = d.ExecuteDataRow("sptApprovalStepDefGet")


      If d.Populated Then
        mlApprovalStepDefKey = u.OverrideNull(row("ApprovalStepDefKey"), 0)
        mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
        msEntity = u.OverrideNull(row("Entity"), "")
        mlEntityKey = u.OverrideNull(row("EntityKey"), 0)
        msSubject = u.OverrideNull(row("Subject"), "")
        mlDisplayOrder = u.OverrideNull(row("DisplayOrder"), 0)
        miAction = u.OverrideNull(row("Action"), 0)
        msInstructions = u.OverrideNull(row("Instructions"), "")
        miEnableRouting = u.OverrideNull(row("EnableRouting"), 0)
        miAllApprove = u.OverrideNull(row("AllApprove"), 0)
        mlDaysToApprove = u.OverrideNull(row("DaysToApprove"), 1)
      Else
        ClearForm()
        msErrors = d.ErrorsHTML()
      End If

    End Sub

    ''' <summary>
    ''' The existing row is read first so that ApprovalUsers and NotifyUsers can be passed back
    ''' unchanged, because this form does not edit those columns.
    ''' </summary>
    Private Sub Update()

      If ValidateForm() Then

        ' Load the row for update
        '
        ' Data layer access code for Update added to the Common Table Table
        '
        d.RemoveParameters(False)
        d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, mlApprovalStepDefKey, 0, 0)
        Dim row As DataRow = d.ExecuteDataRow("sptApprovalStepDefGet")

        d.RemoveParameters(False)
        d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(mlApprovalStepDefKey), 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity), 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlEntityKey), 0, 0)
        d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject), 0, 0)
        d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(miAction), 0, 0)
        d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, u.DBValue(msInstructions), 0, 0)
        d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(miEnableRouting), 0, 0)
        d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(miAllApprove), 0, 0)
        d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(mlDaysToApprove), 0, 0)


        ' Update field from existing Record to maintain
        '
        d.AddParameter("@ApprovalUsers", u.DBValue(row("ApprovalUsers")), 0, 0)
        d.AddParameter("@NotifyUsers", u.DBValue(row("NotifyUsers")), 0, 0)

        ' Update the record
        '
        d.ExecNonQuery("sptApprovalStepDefUpdate")

        ' Only -1 adds a message, and other negative results fail silently. On success the saved
        ' row is reloaded through GetData.
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
        Else
          mbAddMode = False
          msStatus = "(Updated)"
          GetData()
        End If

      End If

    End Sub

    Private Sub Insert()
        
      If ValidateForm() Then
        ' Add data layer access code for Insert to the Common Table Table
        '
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity), 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlEntityKey), 0, 0)
        d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject), 0, 0)
        d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(miAction), 0, 0)
        d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, u.DBValue(msInstructions), 0, 0)
        d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(miEnableRouting), 0, 0)
        d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(miAllApprove), 0, 0)
        ' Output parameter that receives the new step's key after the insert.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

        d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(mlDaysToApprove), 0, 0)
        ' A new step starts with null ApprovalUsers and NotifyUsers.
        d.AddParameter("@ApprovalUsers", DBNull.Value, 0, 0)
        d.AddParameter("@NotifyUsers", DBNull.Value, 0, 0)

        ' Insert the record
        '
        d.ExecNonQuery("sptApprovalStepDefInsert")

        ' Data-layer errors are checked before the return value. If errors occur, mbAddMode is
        ' left unchanged.
        If d.ErrorCount = 0 Then
          If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
            mbAddMode = True
          Else
            ' Keeping the new key here lets UpdateSelected in Page_Load attach the users to the
            ' step just created.
            mlApprovalStepDefKey = d.GetParameterValue("@oIdentity")
            mbAddMode = False
            msStatus = "(Added)"
            GetData()
          End If
        End If
      End If
        
    End Sub
        
    ''' <summary>
    ''' On success it redirects to the listing. On failure it stays on the page in edit mode.
    ''' </summary>
    Private Sub Delete()

      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, mlApprovalStepDefKey, 0, 0)
      d.ExecNonQuery("sptApprovalStepDefDelete")

      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
          mbAddMode = False
        Else
          Response.Redirect(msListingPage)
        End If
      End If

    End Sub

    ''' <summary>
    ''' Marks the option whose value matches miAction. A cleared form holds 0, which matches neither
    ''' option.
    ''' </summary>
    Protected Function ActionDD() As String

      Dim sHTML As String

      sHTML = "<option value='2'>Approve</option>" & _
              "<option value='3'>Notify</option>"

      Return u.DDSetSelected(sHTML, CStr(miAction))

    End Function

    Protected Function PeopleGroupDD() As String

      '  Tabs for the Available Drop Down List.
      '
      Return u.DDSetSelected("<option value'Employees'>Employees</option>" & _
                             "<option value='Contacts'>Contacts</option>", msPeopleGroup)
    End Function
    ''' <summary>
    ''' Builds options with UserKey as the value and UserName as the text. AvailableDD passes 1 for
    ''' employees and 2 for contacts.
    ''' </summary>
    Private Function GetNames(ByVal lType As Short) As String

      Dim dv As DataView
      'Populate Available
      '
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.AddParameter("@Type", lType, 0, 0)
      dv = d.ExecuteDataView("sptUserGetListByType")

      Return u.DDBuildDropDown(dv, "UserName", "UserKey", False)
    End Function
    ''' <summary>
    ''' Any other group value, including the empty one on first load, lists employees.
    ''' </summary>
    Protected Function AvailableDD() As String

      '  Determine the People group
      '
      If msPeopleGroup = "Employees" Then
        Return GetNames(1)
      ElseIf msPeopleGroup = "Contacts" Then
        Return GetNames(2)
      Else
        Return GetNames(1)
      End If

    End Function

    ''' <summary>
    ''' On first load the list comes from the database. On postback it is rebuilt from the posted
    ''' key and name lists, so unsaved choices survive ChangePeople and ChangeType. For example,
    ''' keys "5|9|" with names "A|B|" give two options, and the trailing empty entry is skipped.
    ''' </summary>
    Protected Function SelectedDD() As String

      Dim sSelectedKeys() As String
      Dim sSelectedNames() As String
      Dim sHTML As String
      Dim iCounter As Short

      '  Tab Select for the Selected Drop Down List.
      '
      If Not IsPostBack Then
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@ApprovalStepDefKey", mlApprovalStepDefKey, 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptApprovalStepUserDefGetList"), "UserName", "AssignedUserKey", False)
      Else
        sSelectedKeys = Split(msSelectedKeys, "|")
        sSelectedNames = Split(msSelectedNames, "|")
        sHTML = ""

        For iCounter = 0 To UBound(sSelectedKeys)
          If sSelectedKeys(iCounter).Length > 0 Then
            sHTML = sHTML & "<option value='" & Server.HtmlEncode(sSelectedKeys(iCounter)) & "'>"
            sHTML = sHTML & Server.HtmlEncode(sSelectedNames(iCounter)) & "</option>"
          End If
        Next iCounter

        Return sHTML
      End If

    End Function

    ''' <summary>
    ''' Deletes every stored user for the step, then re-inserts the posted keys in order.
    ''' DisplayOrder is the 1-based position in the split list, counting empty entries, so "12||7"
    ''' stores 12 at 1 and 7 at 3.
    ''' </summary>
    Private Sub UpdateSelected()
      Dim msFields() As String
      Dim sFields As String
      Dim lCounter As Long


      ' Delete the old ones whether changed or not.
      '
      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", mlApprovalStepDefKey, 0, 0)
      d.ExecNonQuery("sptApprovalStepUserDefDelete")


      sFields = u.OverrideBlank(Request.Form("SelectedKeys"))

      ' A blank list leaves the step with no assigned users, because the delete has already run.
      If sFields.Trim.Length = 0 Then Return
      msFields = Split(sFields, "|")

      For lCounter = 0 To UBound(msFields)
        If msFields(lCounter).Length > 0 Then InsertField(msFields(lCounter), lCounter + 1)
      Next lCounter

    End Sub

    ''' <summary>
    ''' The string key from UpdateSelected is converted to Long when passed in. Every row is stored
    ''' with Entity "User".
    ''' </summary>
    Private Sub InsertField(ByVal UserKey As Long, ByVal DisplayOrder As Long)

      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", mlApprovalStepDefKey, 0, 0)
      d.AddParameter("@AssignedUserKey", UserKey, 0, 0)
      d.AddParameter("@DisplayOrder", DisplayOrder, 0, 0)
      d.AddParameter("@Entity", "User", 0, 0)
      d.ExecNonQuery("sptApprovalStepUserDefInsert")

    End Sub
    ''' <summary>
    ''' The name is set only when a row is found. Otherwise msRequestName keeps its previous value.
    ''' </summary>
    Private Sub GetRequestInfo()

      d.RemoveParameters(False)
      d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, mlEntityKey, 0, 0)
      row = d.ExecuteDataRow("sptRequestDefGet")
      If d.Populated Then
        msRequestName = u.OverrideNull(row("RequestName"), "")
      End If

    End Sub
    ''' <summary>
    ''' Passes the step key and the direction to sptApprovalStepDefMove, which does the reordering.
    ''' MoveDown differs only in sending Down.
    ''' </summary>
    Private Sub MoveUp()

      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", mlApprovalStepDefKey, 0, 0)
      d.AddParameter("@Direction", "Up", 0, 0)
      d.ExecNonQuery("sptApprovalStepDefMove")

    End Sub
    Private Sub MoveDown()

      d.RemoveParameters(False)
      d.AddParameter("@ApprovalStepDefKey", mlApprovalStepDefKey, 0, 0)
      d.AddParameter("@Direction", "Down", 0, 0)
      d.ExecNonQuery("sptApprovalStepDefMove")

    End Sub

  End Class
End Namespace
