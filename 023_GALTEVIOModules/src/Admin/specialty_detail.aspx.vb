Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class specialty_detail
    Inherits GALTEVIO.Framework.Page

    Protected mlSkillKey As Long
    Protected mlSkillSpecialtyKey As Long
    Protected msSpecialtyName As String
    Protected msKeywords As String
    Protected msDescription As String
    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#Region "Standard Page Code"

    'This code can probably be copy/pasted as-is.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' The page load event.  This code will be consistent in most GALTEVIO pages.
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'The authority required by this page.  If the user does not have this authority
        'he/she will be redirected to the permissions error page.  An empty string for
        'msAuthority allows ANYONE to view this page.
        InitPage("adminsetup_CM")

        'The listing page for this edit page (to return to after updates, deletes, etc)  If this
        'value is not set, the code in the Class_Behavior.vb will redirect the user to the
        'file listed here (except adding additional paramater to reload the Find).  This is a
        'Framework 2.0+ feature.
        msListingPage = "skills.aspx"

        ' Every value the page works with is rebuilt on each request: from the query string on
        ' first load, from the posted form on postback.
        If Not IsPostBack Then  'The user first opens the page
            '---- Read the paramaters being passed to this page...
            mlSkillSpecialtyKey = u.OverrideBlank(QS("SkillSpecialtyKey"), 0)
            mlSkillKey = u.OverrideBlank(QS("SkillKey"), 0)

            ' A zero key means add mode. ClearForm leaves mlSkillKey as passed, so the add link
            ' from FormatSkill creates the specialty under that skill.
            If mlSkillSpecialtyKey = 0 Then
                ClearForm()
                'If the record key is zero, make this page act in 'add' mode
                mbAddMode = True
            Else
                GetData()
                ' If GetData finds no row it clears the form, including the key, so the page
                ' falls back to add mode.
                mbAddMode = (mlSkillSpecialtyKey = 0)
            End If
        Else    'The page is being 'posted back' to itself
            ' State comes back from the hidden fields written at the end of the previous load, so
            ' ReadForm must run before any command is handled.
            ReadForm()

            'Determine which 'command button' was clicked by the user,
            'then take acting on that command
            'Standard Commands: Save, New, Cancel, Delete 
            'Custom commands specific to this page go here too!
            Select Case msCommandButton
                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If

                    'Add additional script to the LIST_tName object, so that the associated
                    'listing page will refresh it's Find after this record is Saved
                    AddRefreshListScript(LIST_tSkillSpecialty)

                ' New keeps mlSkillKey, so the next save adds another specialty to the same skill.
                Case "New" : ClearForm() : mbAddMode = True
                Case "Cancel" : Cancel()
                Case "Delete" : Delete()
                Case Else
                    'Called when user hits enter in a text box or similar
                    'Acts just like hitting 'save'
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
            End Select
        End If


        'This block of code is used to 'fill' the page with it's various data
        '1) Clear out the parameters
        d.RemoveParameters()

        '2) Add a parameter for the Company Key.  Many queries in GALTEVIO will
        '   need this information.
        d.AddParameter("@CompanyKey", s.CompanyKey)

        '4) Add the query for the grid (the 'List Query')
        PageList.Theme = mlTheme
        ' The grid is queried after the command has run, so a save or delete made in this request
        ' already shows in the list.
        PageList.DataSource = d.ExecuteDataView("sptSkillGetListForGrid")
        PageList.DataBind()

        '5) Remember to capture the record count...
        mlRecordCount = PageList.RecordCount

        'This call to the ctlFormTabs control, part of the Framework library adds much of this 
        'page's navigational elements: It's primary crumbs, the tabs and subtabs, and the
        'secondary crumbs
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = CCSection.Admin
            .AddCrumb("Skills", "skills.aspx")
            .AddCrumb("Edit Specialty", "")
        End With

        'This call to the ctlFormButtons button control will set up the buttons that
        'are used on the bottom of this page, provide the page with it's status message,
        'and help 'prettify' the button bar.
        With ctlFormButtons
            ' The buttons are built after command handling, so they reflect the mode after an
            ' insert or a failed save.
            .AddStandardButtons(mbAddMode)
            .StatusMsg = msStatus
        End With

        AddSecondButton()

        '*****************Adding EXTRA HIDDEN Fields
        'This is a performance enhancement. Usually, if a variable ends up on a page
        'inside an 'input', like ctlPageMode, it should use the AddFieldItem function, 
        'so it gets Viewstated. Alternatively, if the variable is only needed when the 
        'page is being built, then it should use the AddField function, the way these
        'variables are. That will save some viewstate load. As a use case, if you want
        'the user's privilege level in the database portion of your page, use AddField
        AddField("AddMode", CStr(mbAddMode))
        ' ReadForm reads these fields back on the next postback. If one is dropped, its value
        ' comes back as zero or False.
        AddField("SkillSpecialtyKey", CStr(mlSkillSpecialtyKey))
        AddField("SkillKey", CStr(mlSkillKey))


        ' End of page setup
        '****************************

    End Sub
#End Region

    ''' <summary>
    ''' mlSkillKey is deliberately left alone so the parent skill survives a clear.
    ''' </summary>
    Private Sub ClearForm()
        mlSkillSpecialtyKey = 0
        msKeywords = Nothing
        msDescription = Nothing
        msSpecialtyName = Nothing
    End Sub

    Private Sub ReadForm()
        'Unlike ClearForm, the ReadForm function is driven directly by the controls
        'used in the form.  Every textbox, datagrid, datalist or any other form based
        'object needs to be read here and placed into a variable for later use by the page.

        'Command button...
        GetButton("Save", "CommandButton")

        'Normal fields...
        mlSkillSpecialtyKey = u.OverrideBlank(Request.Form("SkillSpecialtyKey"), 0)
        mlSkillKey = u.OverrideBlank(Request.Form("SkillKey"), 0)
        ' The hidden field holds CStr of a Boolean ("True" or "False"), and a missing field falls
        ' back to add mode off.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)

        msSpecialtyName = u.OverrideBlank(Request.Form("SpecialtyName"), "")
        ' Request(...) also searches the query string and cookies, unlike the Request.Form reads
        ' above.
        msKeywords = u.OverrideBlank(Request("Keywords"), "")
        msDescription = u.OverrideBlank(Request("Description"), "")

    End Sub

    ''' <summary>
    ''' This checks every error held by u, not only the ones added here, so an earlier error also
    ''' blocks the save.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        ' Perform your validations here
        'If bValid = False then... add error messages to the u.object.
        'For example: 

        u.Required(msSpecialtyName, "A specialty name is required")

        'no code should go below this block:
        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub Cancel()
        'Return to the previous page without making changes...
        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Only the text fields are loaded. mlSkillKey keeps whatever value was passed in.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters()
        d.AddParameter("@SkillSpecialtyKey", mlSkillSpecialtyKey)
        row = d.ExecuteDataRow("sptSkillSpecialtyGet")
        If d.Populated Then
            'Column assignments go here
            msSpecialtyName = u.OverrideNull(row("SpecialtyName"))
            msKeywords = u.OverrideNull(row("Keywords"))
            msDescription = u.OverrideNull(row("Description"))
        Else
            ClearForm()
            ' ClearForm also resets the key to 0, so a missing record leaves an empty form plus
            ' the data-layer errors.
            msErrors = d.ErrorsHTML
        End If
    End Sub

    Private Sub Update()
        If Not ValidateForm() Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@SkillSpecialtyKey", SqlDbType.Int, 16, u.DBValue(mlSkillSpecialtyKey))

        d.AddParameter("@SkillKey", SqlDbType.Int, 16, u.DBValue(mlSkillKey))
        d.AddParameter("@SpecialtyName", SqlDbType.VarChar, 300, u.DBValue(msSpecialtyName))
        d.AddParameter("@Keywords", SqlDbType.VarChar, 300, u.DBValue(msKeywords))
        d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription))

        d.ExecNonQuery("sptSkillSpecialtyUpdate")

        If d.ErrorCount <> 0 Then Exit Sub

        'Return Value Parsing Go Here
        If d.ReturnValue < 0 Then
            ' On failure there is no reload, so the user's edited values stay on the form.
            u.ErrorAdd("This specialty could not be updated")
            Return
        End If

        mbAddMode = False
        msStatus = "(Updated)"
        ' Reloading shows the values as stored rather than as typed.
        GetData()

        'Add additional script to the LIST_tName object, so that the associated
        'listing page will refresh it's Find after this record is Updated
        AddRefreshListScript(LIST_tSkillSpecialty)

    End Sub

    Private Sub Insert()
        If Not ValidateForm() Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@SkillKey", SqlDbType.Int, 16, u.DBValue(mlSkillKey))
        d.AddParameter("@SpecialtyName", SqlDbType.VarChar, 300, u.DBValue(msSpecialtyName))
        d.AddParameter("@Keywords", SqlDbType.VarChar, 300, u.DBValue(msKeywords))
        d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription))

        d.AddIdentity("@oIdentity")

        d.ExecNonQuery("sptSkillSpecialtyInsert")

        ' Data-layer errors end the insert with mbAddMode still as posted, so the form stays in
        ' add mode.
        If d.ErrorCount <> 0 Then Exit Sub

        'Return Value Parsing Go Here
        If d.ReturnValue < 0 Then
            ' Only -1 gets a message here. Other negative codes keep add mode without adding one.
            If d.ReturnValue = -1 Then
                u.ErrorAdd("This specialty could not be inserted")
            End If

            mbAddMode = True
            Return
        End If

        'Everything Worked
        'Parse any identity Variables here
        mlSkillSpecialtyKey = CType(d.GetParameterValue("@oIdentity"), Long)
        mbAddMode = False
        msStatus = "(Added)"
        ' GetData reads by mlSkillSpecialtyKey, so the identity must be captured first or the
        ' reload would look up key 0.
        GetData()

        'Add additional script to the LIST_tName object, so that the associated
        'listing page will refresh it's Find after this record is Inserted
        AddRefreshListScript(LIST_tSkillSpecialty)

    End Sub

    Private Sub Delete()
        d.RemoveParameters()
        d.AddParameter("@SkillSpecialtyKey", SqlDbType.Int, 16, u.DBValue(mlSkillSpecialtyKey))
        d.ExecNonQuery("sptSkillSpecialtyDelete")

        ' Delete runs no validation. On a data-layer error the page stays put and shows the record
        ' as it was.
        If d.ErrorCount <> 0 Then Exit Sub

        'Return Value Parsing Go Here
        If d.ReturnValue = -1 Then
            u.ErrorAdd("You can not delete this specialty because it is already in use")
            ' The record still exists, so the page stays in edit mode.
            mbAddMode = False
            Return
        End If

        AddRefreshListScript(LIST_tSkillSpecialty)

        'Redirect back to the listing page...
        Response.Redirect(msListingPage)

    End Sub


    Protected Function FormatSkill(ByVal row As DataRowView) As String
        Dim sRet As String
        ' The add link carries only SkillKey, so the detail page opens in add mode for that skill.
        ' Only SkillName is HTML-encoded.
        sRet = "<a href=""" & u.BuildLink("skill_detail.aspx", "SkillKey=" & row.Item("SkillKey")) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit Skill"" border=0 align=""absmiddle""></a>" & vbCrLf
        sRet = sRet & "<a href=""" & u.BuildLink("specialty_detail.aspx", "SkillKey=" & row.Item("SkillKey")) _
            & """><img src=""../images/" & mlTheme & "/icon_plus.gif"" alt=""Add a new specialty to this skill"" border=0 align=""absmiddle""></a>"
        sRet &= "&nbsp;&nbsp;" & "<b>"
        sRet &= System.Web.HttpUtility.HtmlEncode(Convert.ToString(row.Item("SkillName"))) & "</b>"
        Return sRet
    End Function

    Protected Function FormatSpecialty(ByVal row As DataRowView) As String
        Dim sRet As String
        sRet = ""


        ' A row with a null or empty specialty name gets an empty cell and no edit link.
        If CType(u.OverrideNull(row.Item("SpecialtyName")), String).Length > 0 Then
            ' Both keys are passed so the edit page loads the specialty and still knows its parent
            ' skill for the next save.
            sRet = "<a href=""" & u.BuildLink("specialty_detail.aspx", "SkillSpecialtyKey=" & row.Item("SkillSpecialtyKey") & "&SkillKey=" & row.Item("SkillKey")) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit this specialty"" border=0 align=""absmiddle""></a>"
            sRet &= "&nbsp;&nbsp;"
            sRet = sRet & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row.Item("SpecialtyName")))
        End If

        Return sRet
    End Function

End Class
End Namespace
