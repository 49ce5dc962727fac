' Lets the signed-in user add, change or delete one rated specialty under a skill, and lists that
' user's skills and specialties in a grid below the form. Page_Load first reads the keys. On the
' first request it either loads the record through GetData or clears the form. On a postback
' ReadForm restores state from the posted fields, and msCommandButton then picks Insert, Update,
' Delete, Cancel or AssignToProjects. Unless a redirect ends the request, the page then rebuilds
' the skill name, grid, tabs and buttons, and writes hidden fields that ReadForm reads back on the
' next postback.
Namespace Admin
Public Class myinfo_specialty_detail
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Taken from s.UserKey both here and in ReadForm, never from the query string or the form.
    ''' </summary>
    Protected mlUserKey As Long
    ''' <summary>
    ''' 0 means no saved record yet, which is add mode.
    ''' </summary>
    Protected mlUserSkillSpecialtyKey As Long
    Protected mlSkillKey As Long
    Protected mlSkillSpecialtyKey As Long
    ''' <summary>
    ''' Holds 1 to 10 from RatingDD, or 0 after ClearForm.
    ''' </summary>
    Protected mlRating As Long
    Protected miActive As String
    Protected msDescription As String
    Protected msSkillName As String

    Protected msEmployeeName As String
    ''' <summary>
    ''' True when the grid query for this user returned rows.
    ''' </summary>
    Protected mbHasSkills As Boolean


#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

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

        InitPage()

        mlUserKey = s.UserKey
        ' Blank or missing becomes 0; on a postback ReadForm replaces it with the posted SkillKey
        ' field.
        mlSkillKey = u.OverrideBlank(QS("SkillKey"), 0)
        ' Built before the command switch because Cancel and Delete redirect here.
        msListingPage = u.BuildLink("myinfo_skills.aspx", "UserKey=" & mlUserKey)


        If IsPostBack = False Then
            ' A missing or blank key gives 0, which opens the form in add mode.
            mlUserSkillSpecialtyKey = u.OverrideBlank(QS("UserSkillSpecialtyKey"), 0)
            If mlUserSkillSpecialtyKey = 0 Then
                'We're in add mode
                ClearForm()
                mbAddMode = True
            Else
                'We're in edit mode, fill in the values
                GetData()
                mbAddMode = False
            End If
        Else
            'When we are posting to ourself, fill in the values from the posted page
            ReadForm()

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
                Case "AssignAll"
                    AssignToProjects()
                    msStatus = "( Assigned to All Active Projects )"
                ' Any other command, an empty one included, is treated as a save in edit mode and
                ' runs Update even when mbAddMode is True.
                Case Else
                    Update()
            End Select

        End If

        msEmployeeName = s.UserName



        ' Runs after the switch, so on a postback it uses the SkillKey that was posted.
        GetSkillName()

        'Get the data to fill in the list
        d.RemoveParameters()
        d.AddParameter("@UserKey", mlUserKey)
        PageList.Theme = mlTheme
        ' The grid lists every skill of the user, not only the skill being edited.
        PageList.DataSource = d.ExecuteDataView("sptUserSkillGetListForGrid")
        mbHasSkills = d.Populated

        'Databind the data grid
        PageList.DataBind()
        'Save the record count
        mlRecordCount = PageList.RecordCount

        'Build the tabs
        With ctlFormTabs
            .Theme = CShort(mlTheme)
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
            .AddCrumb("My Settings")
            .AddTab("My Info", "myinfo.aspx", 80, False)
            .AddSelectedTab("My Skills", 80)
            .AddTab("Labor Budgets", "myinfo_laborbudget.aspx", 80, False)
            .AddTab("Read System Messages", "myinfo_messages.aspx", 80, False)
        End With

        With ctlFormButtons
            ' mbAddMode as left by the switch decides which standard buttons appear.
            .AddStandardButtons(mbAddMode, False)
            .StatusMsg = msStatus
        End With
        AddSecondButton()

        ' These hidden fields are written after the command has run, so they carry its result
        ' forward. For example, an Insert that returns identity 42 writes UserSkillSpecialtyKey=42
        ' and AddMode=False, and the next Save then runs Update.
        AddField("AddMode", mbAddMode)
        AddField("UserKey", mlUserKey)
        AddField("SkillKey", mlSkillKey)
        AddField("UserSkillSpecialtyKey", mlUserSkillSpecialtyKey)

    End Sub

    ''' <summary>
    ''' Leaves mlUserKey and mlSkillKey as they are, so New starts a fresh specialty under the same
    ''' skill.
    ''' </summary>
    Private Sub ClearForm()
        'Empty the form local variables to clear the form

        mlUserSkillSpecialtyKey = 0
        mlSkillSpecialtyKey = 0
        mlRating = 0
        msDescription = Nothing

    End Sub

    Private Sub ReadForm()
        'Read the values entered on the form into the local variables

        GetButton("Save")

        mlUserKey = s.UserKey
        mlSkillKey = u.OverrideBlank(Request.Form("SkillKey"), 0)
        mlUserSkillSpecialtyKey = u.OverrideBlank(Request.Form("UserSkillSpecialtyKey"), 0)
        ' A blank AddMode field becomes False, which means edit mode.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
        mlSkillSpecialtyKey = u.OverrideBlank(Request.Form("SkillSpecialtyKey"), 0)
        mlRating = u.OverrideBlank(Request.Form("Rating"), 0)
        msDescription = u.OverrideBlank(Request("Description"))

    End Sub

    ''' <summary>
    ''' The only rule is that a specialty was chosen: 0 means nothing was selected in
    ''' SkillSpecialtyDD.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        'Validate the form data

        If mlSkillSpecialtyKey = 0 Then
            u.ErrorAdd("You must select a specialty")
        End If

        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub Cancel()
        'User pressed Cancel button, return to the previous page
        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Also runs after a successful Insert or Update, so the form shows the saved values.
    ''' </summary>
    Private Sub GetData()

        d.RemoveParameters()
        d.AddParameter("@UserSkillSpecialtyKey", mlUserSkillSpecialtyKey)
        row = d.ExecuteDataRow("sptUserSkillSpecialtyGet")

        If d.Populated Then
            mlSkillSpecialtyKey = u.OverrideNull(row("SkillSpecialtyKey"), 0)
            mlRating = u.OverrideNull(row("Rating"), 0)
            msDescription = u.OverrideNull(row("Description"), "")
        Else
            'Clear the form data
            ClearForm()
            ' When no row is found, the form is cleared and the errors are shown instead.
            msErrors = d.ErrorsHTML()
        End If

    End Sub

    Private Sub Update()
        If ValidateForm() Then
            ' The update below finds the record by person and specialty, so another specialty
            ' is another record: it is added and the edited record deleted.
            Dim lEditedKey As Long = mlUserSkillSpecialtyKey
            d.RemoveParameters()
            d.AddParameter("@UserSkillSpecialtyKey", lEditedKey)
            row = d.ExecuteDataRow("sptUserSkillSpecialtyGet")
            ' If the row is missing or its specialty is unchanged, the code falls through to the
            ' ordinary update below.
            If d.Populated AndAlso u.OverrideNull(row("SkillSpecialtyKey"), 0L) <> mlSkillSpecialtyKey Then
                Insert()
                ' Set after Insert so the form stays in edit mode even when Insert reported a
                ' duplicate.
                mbAddMode = False
                ' When Insert failed, for example because specialty 5 already exists for this
                ' person, the key is still 7, and the old record is kept.
                If mlUserSkillSpecialtyKey <> lEditedKey Then
                    d.RemoveParameters(False)
                    d.AddParameter("@UserSkillSpecialtyKey", SqlDbType.Int, 16, lEditedKey)
                    d.ExecNonQuery("sptUserSkillSpecialtyDelete")
                    msStatus = "(Updated)"
                End If
                Exit Sub
            End If

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(mlUserKey))
            d.AddParameter("@SkillSpecialtyKey", SqlDbType.Int, 16, u.DBValue(mlSkillSpecialtyKey))
            d.AddParameter("@Rating", SqlDbType.Int, 16, u.DBValue(mlRating))
            d.AddParameter("@Description", SqlDbType.VarChar, 100, u.DBValue(msDescription))
            d.AddParameter("@Selected", 1)

            'Execute the UPDATE method (pass the name of the stored procedure)
            d.ExecNonQuery("sptUserSkillSpecialtyUpdate")
            ' A negative return value is reported as a duplicate; otherwise the saved values are
            ' reloaded.
            If d.ReturnValue < 0 Then
                u.ErrorAdd("This specialty already exists for this person")
            Else
                mbAddMode = False
                msStatus = "(Updated)"
                GetData()
            End If
        End If
    End Sub

    Private Sub Insert()
        If ValidateForm() Then
            d.RemoveParameters(False)

            d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(mlUserKey))
            d.AddParameter("@SkillSpecialtyKey", SqlDbType.Int, 16, u.DBValue(mlSkillSpecialtyKey))
            d.AddParameter("@Rating", SqlDbType.Int, 16, u.DBValue(mlRating))
            d.AddParameter("@Description", SqlDbType.VarChar, 100, u.DBValue(msDescription))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptUserSkillSpecialtyInsert")
            ' The return value is only checked when the call itself reported no errors.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    ' Only -1 gets a message; any other negative value just keeps the form in add
                    ' mode.
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This specialty already exists for this person")
                    End If
                    mbAddMode = True
                Else
                    ' The new identity becomes the current key, so GetData can reload the record
                    ' and the hidden field carries it to the next postback.
                    mlUserSkillSpecialtyKey = CLng(d.GetParameterValue("@oIdentity"))
                    mbAddMode = False
                    msStatus = "(Added)"
                    GetData()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A return of -1 keeps the user on the page in edit mode; any other successful result goes
    ''' back to the listing. When errors occur, the page simply redisplays.
    ''' </summary>
    Private Sub Delete()
        d.RemoveParameters(False)
        d.AddParameter("@UserSkillSpecialtyKey", SqlDbType.Int, 16, u.DBValue(mlUserSkillSpecialtyKey))
        d.ExecNonQuery("sptUserSkillSpecialtyDelete")
        If d.ErrorCount = 0 Then
            If d.ReturnValue = -1 Then
                mbAddMode = False
            Else
                Response.Redirect(msListingPage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends only the user key; Page_Load sets the status text after this returns.
    ''' </summary>
    Private Sub AssignToProjects()
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", mlUserKey)
        d.ExecNonQuery("sptUserAssignToAllProjects")
    End Sub

    Private Sub GetSkillName()

        d.RemoveParameters()
        d.AddParameter("@SkillKey", mlSkillKey)
        row = d.ExecuteDataRow("sptSkillGet")

        ' When no skill row is found, msSkillName keeps its earlier value.
        If d.Populated Then
            msSkillName = u.OverrideNull(row("SkillName"), "")
        End If

    End Sub

    ''' <summary>
    ''' Lists only the specialties of the current skill, with the current specialty marked as
    ''' selected.
    ''' </summary>
    Protected Function SkillSpecialtyDD() As String
        Dim sDD As String
        d.RemoveParameters(False)
        d.AddParameter("@SkillKey", mlSkillKey)
        sDD = u.DDBuildDropDown(d.ExecuteDataView("sptSkillSpecialtyGetList"), _
        "SpecialtyName", "SkillSpecialtyKey")
        Return u.DDSetSelected(sDD, mlSkillSpecialtyKey)
    End Function

    ''' <summary>
    ''' A fixed scale from 1 to 10, with labels only on the two ends; mlRating picks the selected
    ''' option.
    ''' </summary>
    Protected Function RatingDD() As String
        Dim sDD As String
        sDD = "<option value=1>1 - Very Little Skill</option>" & _
        "<option value='2'>2</option>" & _
        "<option value='3'>3</option>" & _
        "<option value='4'>4</option>" & _
        "<option value='5'>5</option>" & _
        "<option value='6'>6</option>" & _
        "<option value='7'>7</option>" & _
        "<option value='8'>8</option>" & _
        "<option value='9'>9</option>" & _
        "<option value='10'>10 - Expert</option>"
        Return u.DDSetSelected(sDD, mlRating)
    End Function

    ''' <summary>
    ''' Returns two icon links and then the skill name. The plus link carries no
    ''' UserSkillSpecialtyKey, so it opens this page in add mode for that skill.
    ''' </summary>
    Protected Function FormatSkill(ByVal row As DataRowView) As String
        Dim sResults As String

        sResults = "<a href=""" & _
        u.BuildLink("myinfo_skill_detail.aspx", _
        "UserSkillKey=" & row("UserSkillKey") & _
        "&UserKey=" & mlUserKey) & _
        """><img src=""../images/" & mlTheme & _
        "/icon_edit.gif"" alt=""Edit Skill"" align=absmiddle border=0></a>"

        sResults = sResults & "<a href=""" & _
        u.BuildLink("myinfo_specialty_detail.aspx", _
        "UserKey=" & mlUserKey & "&SkillKey=" & row("SkillKey")) & _
        """><img src=""../images/" & mlTheme & _
        "/icon_plus.gif"" alt=""Add a Specialty"" align=absmiddle border=0></a>"

        sResults = sResults & "&nbsp;&nbsp;"

        sResults = sResults & row("SkillName")

        Return sResults

    End Function

    ''' <summary>
    ''' Returns an empty cell when the row has no specialty name, so a skill without specialties
    ''' shows no edit link.
    ''' </summary>
    Protected Function FormatSpecialty(ByVal row As DataRowView) As String
        Dim sResults As String = ""

        If u.OverrideNull(row("SpecialtyName")).Length > 0 Then
            sResults = "<a href=""" & _
            u.BuildLink("myinfo_specialty_detail.aspx", _
            "UserSkillSpecialtyKey=" & row("UserSkillSpecialtyKey") & _
            "&UserKey=" & mlUserKey & _
            "&SkillKey=" & row("SkillKey")) & _
            """><img src=""../images/" & mlTheme & _
            "/icon_edit.gif"" alt=""Edit the Specialty"" align=absmiddle border=0></a>"

            sResults = sResults & "&nbsp;&nbsp;"

            ' The specialty name is HTML-encoded before it is added to the cell.
            sResults = sResults & Server.HtmlEncode(u.OverrideNull(row("SpecialtyName")))
        End If

        Return sResults
    End Function

End Class
End Namespace
