' Serves a detail form for one distribution group: its group name, its active flag and whether it
' is personal or global, plus the users in it. On the first request the key, scope and an optional
' user-removal action come from the query string, and the page either loads the record or starts
' an empty add form. On a postback it reads the posted fields back and, depending on the clicked
' command button, inserts, updates, copies or deletes the group, or adds members to it. Key, add
' mode and scope travel between requests as fields added at the end of each load, so every
' postback relies on the previous load having written them. Deleting the group or changing its
' members first checks that the group appears in the list returned for the current company and
' user.
Imports GALTEVIO.Framework.Controls

Namespace Calendar
Partial Public Class distribution_group_detail
    Inherits GALTEVIO.Framework.Page
    ''' <summary>
    ''' Key of the group shown; zero on the first request means no record and leads to add mode.
    ''' </summary>
    Protected mlDistributionGroupKey As Long
    Protected msGroupName As String
    ''' <summary>
    ''' Scope flag, read as 1 for a personal group and 0 for a global one by Title and the Copy
    ''' button choice.
    ''' </summary>
    Protected miPersonal As Int32
    Protected miActive As Int32
    ''' <summary>
    ''' Member count from the last bind; stays zero in add mode because GetUserList returns early.
    ''' </summary>
    Protected miUserCount As Int32 = 0
    ''' <summary>
    ''' Only the value "DeleteUser" triggers an action.
    ''' </summary>
    Protected msAction As String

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
        InitPage("", "")

        DualModeQS = True

        If IsPostBack = False Then
            mlDistributionGroupKey = u.OverrideBlank(QS("DistributionGroupKey", False), 0, "")
            miPersonal = u.OverrideBlank(QS("Personal", False), 0, "")
            ' Built from the scope, e.g. Personal 1 gives "distribution_groups.aspx?Personal=1";
            ' Cancel and Delete redirect here.
            msListingPage = "distribution_groups.aspx?Personal=" & miPersonal

            msAction = QS("Action", False)
            ' Runs after the key is read, because DeleteUser and IsListedGroup both use
            ' mlDistributionGroupKey.
            If msAction = "DeleteUser" Then DeleteUser()

            If mlDistributionGroupKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ' Must run first: it restores the key, scope and add mode that every command below
            ' depends on.
            ReadForm()
            msListingPage = "distribution_groups.aspx?Personal=" & miPersonal

            Select Case msCommandButton
                Case "Save"
                    ' The add mode restored from the posted AddMode field decides between
                    ' inserting and updating.
                    If mbAddMode Then Insert() Else Update()
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                Case "SelectUser"
                    ' Members can only be attached to a group that already has a key.
                    If Not mbAddMode Then AddUser()
                Case "Copy"
                    ' "Copy" keeps the current scope while "Copy Personal" forces 1, so a global
                    ' group can be copied as a personal one.
                    Copy(miPersonal)
                Case "Copy Personal"
                    Copy(1)
                Case Else
                    'Just do the Update
                    Update()
            End Select

        End If

        ' Bound after the commands have run, so the list shows members added or removed in this
        ' request.
        GetUserList()

        ctlFormButtons.AddStandardButtons(mbAddMode, False)

        ' Copy buttons appear only for a saved group; a global group gets both, a personal group
        ' only "Copy".
        If mbAddMode = False Then
            If miPersonal = 0 Then
                ctlFormButtons.AddButton("Copy")
                ctlFormButtons.AddButton("Copy Personal")
            Else
                ctlFormButtons.AddButton("Copy")
            End If
        End If

        ctlFormButtons.StatusMsg = msStatus

        AddSecondButton()

        'Add the current primary key, addmode and any other fields that will be
        'needed the next time the Page_Load runs (postbacks and querystring variable passing)
        AddField("AddMode", mbAddMode)
        ' ReadForm reads these values back on the next postback; AddUserKey is written empty on
        ' every load.
        AddField("DistributionGroupKey", mlDistributionGroupKey)
        AddField("Personal", miPersonal)
        AddField("AddUserKey", "")
    End Sub

    Protected Function Title() As String
        ' Any value other than 1, including 0, yields "Global".
        If miPersonal = 1 Then Return "Personal" Else Return "Global"
    End Function
    ''' <summary>
    ''' Scope is deliberately not reset, so a new group keeps the scope taken from the query string
    ''' or form.
    ''' </summary>
    Private Sub ClearForm()
        mlDistributionGroupKey = 0
        msGroupName = vbNullString
        miActive = 1
    End Sub

    Private Sub ReadForm()
        'Are we on the button click event that caused the postback?  If so compare to
        'the clientside saved value
        GetButton("Save", "CommandButton")

        'Read the posted form
        mlDistributionGroupKey = u.OverrideBlank(Request.Form("DistributionGroupKey"), 0, "")
        miPersonal = u.OverrideBlank(Request.Form("Personal"), 0, "")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        msGroupName = u.OverrideBlank(Request.Form("GroupName"), "")
        ' Blank or missing posted values fall back to 0, False or an empty string.
        miActive = u.OverrideBlank(Request.Form("Active"), 0, "")
    End Sub

    Private Function ValidateForm() As Boolean
        ' The group name is the only required field.
        u.Required(msGroupName, "A Group Name is required")
        If u.ErrorCount > 0 Then Return False Else Return True

    End Function

    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    Private Sub GetData()
        d.RemoveParameters()
        d.AddParameter("@DistributionGroupKey", mlDistributionGroupKey)
        row = d.ExecuteDataRow("sptDistributionGroupGet")

        ' Null columns fall back to key 0, empty name, scope 0 and active 1.
        If d.Populated Then 'We got data.... populate page
            With row
                mlDistributionGroupKey = u.OverrideNull(.Item("DistributionGroupKey"), 0)
                msGroupName = u.OverrideNull(.Item("GroupName"), "")
                miPersonal = u.OverrideNull(.Item("Personal"), 0)
                miActive = u.OverrideNull(.Item("Active"), 1)
            End With
        Else 'Most likely record not found, clear the form
            ClearForm()
            ' Keeps the error HTML so it can be shown on the cleared form.
            msErrors = d.ErrorsHTML
        End If
    End Sub

    Private Sub Update()
        If ValidateForm() = False Then Return

        d.RemoveParameters()
        d.AddParameter("@DistributionGroupKey", SqlDbType.Int, 16, u.DBValue(mlDistributionGroupKey))
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
        d.AddParameter("@Personal", SqlDbType.TinyInt, 16, miPersonal)
        d.AddParameter("@GroupName", SqlDbType.VarChar, 100, u.DBValue(msGroupName))
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)

        d.ExecNonQuery("sptDistributionGroupUpdate")

        ' -1 means a duplicate name; other negative values add no message and leave the form as
        ' posted.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                'If = this error, it is a userfriendly constraint error
                'missing constraint fields are defined in tsdConstraintField
                u.ErrorAdd("This Group Name already exists")
            End If
        Else
            mbAddMode = False
            msStatus = "(Updated)"
            AddRefreshListScript(LIST_tDistributionGroup)
            ' Reloads so the form shows the values as stored after the update.
            GetData()
        End If
    End Sub

    Private Sub Insert()
        If ValidateForm() = False Then Return

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
        d.AddParameter("@Personal", SqlDbType.TinyInt, 16, miPersonal)
        d.AddParameter("@GroupName", SqlDbType.VarChar, 100, u.DBValue(msGroupName))
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptDistributionGroupInsert")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    'If = this error, it is a userfriendly constraint error
                    'missing constraint fields are defined in tsdConstraintField
                    AppendError("This Group Name already exists")
                End If
                ' Keeps add mode so the next Save tries an insert again.
                mbAddMode = True
            Else
                ' The new key is taken from the @oIdentity output before GetData, so the reload
                ' finds the new row.
                mlDistributionGroupKey = d.GetParameterValue("@oIdentity")
                mbAddMode = False
                msStatus = "(Added)"
                AddRefreshListScript(LIST_tDistributionGroup)
                GetData()
            End If
        End If
    End Sub
           

    Private Sub Copy(ByVal iPersonal As Integer)
        ' Copies record and redirects to that page
        d.RemoveParameters()
        d.AddParameter("@DistributionGroupKey", SqlDbType.Int, 16, mlDistributionGroupKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
        d.AddParameter("@Personal", SqlDbType.TinyInt, 16, iPersonal)
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptDistributionGroupCopy")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    'If = this error, it is a userfriendly constraint error
                    'missing constraint fields are defined in tsdConstraintField
                    AppendError("This Group Name already exists")
                End If
            Else
                Dim DistributionGroupKey As Long = d.GetParameterValue("@oIdentity")

                ' Opens the new copy in the requested scope, e.g. key 88 and scope 1 give
                ' "distribution_group_detail.aspx?DistributionGroupKey=88&Personal=1".
                Response.Redirect("distribution_group_detail.aspx?DistributionGroupKey=" & DistributionGroupKey & "&Personal=" & iPersonal)
            End If
        End If

    End Sub

    Private Sub Delete()
        If Not IsListedGroup() Then
            AppendError("This group can not be deleted")
            ' Stays in record mode so the buttons and hidden fields still describe the existing
            ' group.
            mbAddMode = False
            Return
        End If

        d.RemoveParameters()
        d.AddParameter("@DistributionGroupKey", SqlDbType.Int, 16, u.DBValue(mlDistributionGroupKey))
        d.ExecNonQuery("sptDistributionGroupDelete")

        If d.ErrorCount = 0 Then
            ' -1 means the group is used on a calendar; marking it inactive is offered instead.
            If d.ReturnValue = -1 Then 'Can't delete, something is pointing at it.. display a sensible message
                AppendError("This value can not be deleted because it is used on a calendar<br>You may however mark it as inactive ")
                mbAddMode = False
            Else
                AddRefreshListScript(LIST_tDistributionGroup)
                ' A successful delete leaves the page for the listing, so nothing below runs for
                ' the removed key.
                Response.Redirect(msListingPage)
            End If
        End If
    End Sub

    Private Sub AddUser()
        'Deal with more than 1 user selected (multiselect listbox).. array of userkeys[] are delimeted by pipe "|"
        If mbAddMode Then Return
        Dim sAddUserKey As String = u.OverrideBlank(Request.Form("AddUserKey"), "")
        ' A non-zero length counts as true, so an empty selection skips all work.
        If sAddUserKey.Length Then
            If Not IsListedGroup() Then
                AppendError("This group can not be changed")
                Return
            End If

            ' E.g. "12|x|40" splits into three entries; 12 and 40 are added separately and "x" is
            ' skipped by the IsNumeric check.
            Dim aAddUserKey() As String = Split(sAddUserKey, "|")

            Dim i As Integer
            For i = 0 To aAddUserKey.GetUpperBound(0)
                If IsNumeric(aAddUserKey(i)) Then
                    d.RemoveParameters()
                    d.AddParameter("@DistributionGroupKey", SqlDbType.Int, mlDistributionGroupKey)
                    d.AddParameter("@UserKey", SqlDbType.Int, aAddUserKey(i))
                    d.ExecNonQuery("sptDistributionGroupUserInsert")
                End If
            Next
        End If
    End Sub
    Private Sub DeleteUser()
        If mbAddMode Then Return

        ' A missing, blank or zero UserKey skips the removal entirely.
        Dim lKey As Long = u.OverrideBlank(QS("UserKey", False), 0, "")
        If lKey > 0 Then
            If Not IsListedGroup() Then
                AppendError("This group can not be changed")
                Return
            End If
            d.RemoveParameters()
            d.AddParameter("@DistributionGroupKey", SqlDbType.Int, mlDistributionGroupKey)
            d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(QS("UserKey", False), 0, ""))
            d.ExecNonQuery("sptDistributionGroupUserDelete")
        End If
    End Sub

    Private Function IsListedGroup() As Boolean
        'Only a group in the user's own list (the company's global groups and the user's personal ones) is deleted or changed
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@UserKey", s.UserKey)
        Dim dvGroups As DataView = d.ExecuteDataView("sptDistributionGroupGetList")
        If dvGroups Is Nothing Then Return False
        ' Keeps only the current group, e.g. key 57 gives "DistributionGroupKey = 57"; one or more
        ' remaining rows means it is listed.
        dvGroups.RowFilter = "DistributionGroupKey = " & mlDistributionGroupKey
        Return dvGroups.Count > 0
    End Function

    Protected Sub GetUserList()
        If mbAddMode Then Return
        d.RemoveParameters()
        d.AddParameter("@DistributionGroupKey", SqlDbType.Int, mlDistributionGroupKey)
        Dim dv As DataView = d.ExecuteDataView("sptDistributionGroupUserGetList")
        ' Sorted by first name before binding, and the row count is kept for the page.
        dv.Sort = "FirstName"
        miUserCount = dv.Count
        UserList.DataSource = dv
        UserList.s = s
        UserList.Theme = mlTheme
        UserList.DataBind()
    End Sub

End Class
End Namespace
