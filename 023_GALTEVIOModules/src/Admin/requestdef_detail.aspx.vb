' Provides the admin page that creates, edits and deletes a project request definition, along with
' the custom fields and security groups attached to it. On first load the RequestDefKey query
' value picks the mode: zero gives a blank add form, and any other key loads the row through
' GetData. On postback ReadForm rebuilds every field from the posted form, and the command button
' then chooses the action. Save runs Insert or Update, which validate, call the stored procedure
' and reload the row; the selected field and group lists are rewritten only after that succeeds.
' Page_Load writes the key, mode and field set back as hidden fields, so the next postback can
' read them again.
Namespace Admin
    Partial Public Class requestdef_detail
        Inherits GALTEVIO.Framework.Page
        ''' <summary>
        ''' Key of the definition being edited; zero means no row exists yet, which is how Page_Load
        ''' chooses add mode on first load.
        ''' </summary>
        Protected mlRequestDefKey As Long
        Protected msRequestName As String
        ''' <summary>
        ''' Custom field set owned by this definition, allocated in Insert before the row is written
        ''' and carried between requests in the FieldSetKey hidden field.
        ''' </summary>
        Protected mlFieldSetKey As Long 'CustomFields.tFieldSet
        Protected msRequestPrefix As String
        Protected msDescription As String
        Protected mlNextRequestNum As Long
        Protected msProjectDescription As String
        Protected miActive As Integer
        Protected miUseDefaultNameAndEmail As Integer
        Protected miRequireProjectName As Integer
        Protected miRequireProjectDescription As Integer
        Protected miRequesterToProjectTeam As Integer
        Protected miSendConfirmation As Integer
        Protected msConfirmationMessage As String
        Protected miDisplayProjectFields As Integer
        Protected miDisplayClientProjNbr As Integer
        Protected miDisplayCampaign As Integer
        Protected miMinDays As Integer
        Protected miPrintSpecOnSeparatePages As Integer
        Protected msTemplateProjectNumber As String
        Protected msCreatedBy As String
        Protected msCreatedDate As String
        Protected msUpdatedBy As String
        Protected msUpdatedDate As String
        ''' <summary>
        ''' Associated-entity name used both when a new field set is allocated and when the
        ''' available field definitions are listed, so both refer to the same entity.
        ''' </summary>
        Private msAE As String = "RequestDef"
        Protected msApproveEmailSubject As String
        Protected msRejectEmailSubject As String
        Protected msSendForApprovalEmailSubject As String
        Protected msClientEmailSubject As String
        Protected miSelectSpecAddList As Integer
        ''' <summary>
        ''' Pipe-delimited keys and names posted by the selected-fields list; SelectedDD uses them
        ''' to rebuild that list after a postback.
        ''' </summary>
        Private msSelectedKeys As String
        Private msSelectedNames As String
        ''' <summary>
        ''' Same pipe-delimited pair as above, but for the selected security groups used by
        ''' SelectedDDSG.
        ''' </summary>
        Private msSelectedKeysSG As String
        Private msSelectedNamesSG As String
        ''' <summary>
        ''' Set only when Insert or Update finishes without a negative return value, and checked by
        ''' Page_Load before the field and group selections are rewritten.
        ''' </summary>
        Private mbSaved As Boolean
        ''' <summary>
        ''' Confirmation text that ClearForm puts on a new definition until the user changes it.
        ''' </summary>
        Protected Const DEFAULT_CONF_MSG As String = "Your Project Request has been submitted and is under review."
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

        ''' <summary>
        ''' Runs on every request: load or dispatch first, then build the tabs, buttons and hidden
        ''' fields from whatever state that step left behind.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            UsingCalendar = True
            InitPage("adminsetup_projrequest")
            SetFocus("ClassID")
            msListingPage = "requestdef.aspx"

            If Not IsPostBack Then
                ' A missing or blank key becomes 0, which opens an empty add form rather than an
                ' error.
                mlRequestDefKey = u.OverrideBlank(QS("RequestDefKey"), 0)
                If mlRequestDefKey = 0 Then
                    ClearForm()
                    mbAddMode = True
                Else
                    GetData()
                    mbAddMode = False
                End If
            Else
                ' Every field is re-read from the post before dispatch, because nothing but the
                ' hidden fields and ViewState survives between requests.
                ReadForm()
                Select Case msCommandButton
                    Case "Save"
                        ' mbAddMode came from the AddMode hidden field, so a row that Insert added
                        ' earlier in the session is saved through Update on later saves.
                        If mbAddMode Then Insert() Else Update()
                        ' If validation failed or the procedure returned a negative value, mbSaved
                        ' stays False and the stored selections stay as they were.
                        If u.ErrorCount = 0 And mbSaved Then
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
                        ' Leaves for the custom-field editor and passes this page and key as the
                        ' return target, so the user can come back to the same definition.
                        Response.Redirect(u.BuildLink("../customfields/custom_fields.aspx", "AE=RequestDef&OEK=" & s.CompanyKey & "&ReturnLabel=Request Definition&ReturnPage=../admin/requestdef_detail.aspx&ReturnEntity=RequestDef&ReturnKey=" & mlRequestDefKey))
                    Case Else
                        ' Any other posted command saves through Update without rewriting the
                        ' selected fields or groups.
                        Update()
                End Select
            End If

            With ctlFormTabs
                .Theme = mlTheme
                .CCSection = Framework.Controls.CCSection.Admin
                .AddCrumb("Project Request Definitions", msListingPage)
                .AddCrumb("Define Request", "")
                .AddSelectedTab("Basic Info", 80)

                ' The actions and tabs that need an existing key are added only after the
                ' definition has been saved once.
                If mbAddMode = False Then
                    .AddAction("Define Fields", "Submit('DefineFields');", "#")
                    .AddTab("Specifications", u.BuildLink("requestdef_specs.aspx", "RequestDefKey=" & mlRequestDefKey), 80, False)
                    .AddTab("Approval Process", u.BuildLink("requestdef_approval.aspx", "Entity=ProjectRequest&EntityKey=" & mlRequestDefKey))
                End If

            End With

            With ctlFormButtons
                .AddStandardButtons(mbAddMode)
                .StatusMsg = msStatus
            End With
            AddSecondButton()

            ' These hidden fields are what ReadForm reads back on the next postback; if any were
            ' dropped, the page would lose its key, mode or field set.
            AddField("AddMode", mbAddMode)
            AddField("RequestDefKey", mlRequestDefKey)
            AddField("FieldSetKey", mlFieldSetKey)
            AddField("SelectSpecAddList", miSelectSpecAddList)

        End Sub

        ''' <summary>
        ''' Resets every field to the defaults for a new definition: active, project fields shown,
        ''' and default name and email used, with every other flag off.
        ''' </summary>
        Private Sub ClearForm()
            mlRequestDefKey = 0
            msRequestName = Nothing
            mlFieldSetKey = 0 'CustomFields.tFieldSet
            msRequestPrefix = Nothing
            msDescription = Nothing
            mlNextRequestNum = 0
            msProjectDescription = Nothing
            miDisplayProjectFields = 1
            miDisplayClientProjNbr = 0
            miRequireProjectName = 0
            miRequireProjectDescription = 0
            miRequesterToProjectTeam = 0
            miSendConfirmation = 0
            msConfirmationMessage = DEFAULT_CONF_MSG
            miActive = 1
            miUseDefaultNameAndEmail = 1
            ' Assigning Nothing to an Integer gives 0, so a new definition starts with a minimum
            ' of zero days.
            miMinDays = Nothing
            miPrintSpecOnSeparatePages = 0
            msTemplateProjectNumber = ""
            msCreatedBy = ""
            msCreatedDate = ""
            msUpdatedBy = ""
            msUpdatedDate = ""
            msApproveEmailSubject = ""
            msRejectEmailSubject = ""
            msSendForApprovalEmailSubject = ""
            msClientEmailSubject = ""
            miSelectSpecAddList = 0 'default blank
        End Sub

        ''' <summary>
        ''' Rebuilds the page state from the posted form; the hidden key, mode and field set come
        ''' from the AddMode, RequestDefKey and FieldSetKey fields that Page_Load wrote.
        ''' </summary>
        Private Sub ReadForm()

            GetButton("Save", "CommandButton")

            mlRequestDefKey = u.OverrideBlank(Request.Form("RequestDefKey"), 0)
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
            msRequestName = u.OverrideBlank(Request("RequestName"))
            mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0)
            msRequestPrefix = u.OverrideBlank(Request("RequestPrefix"))
            msDescription = u.OverrideBlank(Request("Description"))
            ' The extra message argument gives the text for this field when the posted value is
            ' not numeric; MinDays below uses the same pattern.
            mlNextRequestNum = u.OverrideBlank(Request.Form("NextRequestNum"), 0, "The next request number is not numeric")
            msProjectDescription = u.OverrideBlank(Request("ProjectDescription"))
            ' Checkbox values are stored as integer flags, and ValidateForm compares them with 0
            ' and 1.
            miDisplayProjectFields = u.CheckBoxDBVal(Request.Form("DisplayProjectFields"))
            miDisplayClientProjNbr = u.CheckBoxDBVal(Request.Form("DisplayClientProjNbr"))
            miRequireProjectName = u.CheckBoxDBVal(Request.Form("RequireProjectName"))
            miRequireProjectDescription = u.CheckBoxDBVal(Request.Form("RequireProjectDescription"))
            miRequesterToProjectTeam = u.CheckBoxDBVal(Request.Form("RequesterToProjectTeam"))
            miSendConfirmation = u.CheckBoxDBVal(Request.Form("SendConfirmation"))
            msConfirmationMessage = u.OverrideBlank(Request.Form("ConfirmationMessage"), "")
            miActive = u.CheckBoxDBVal(Request.Form("Active"))
            miUseDefaultNameAndEmail = u.CheckBoxDBVal(Request.Form("UseDefaultNameAndEmail"))
            miMinDays = u.OverrideBlank(Request.Form("MinDays"), 0, "The Minimum Days is not numeric")
            miDisplayCampaign = u.CheckBoxDBVal(Request.Form("DisplayCampaign"))
            miPrintSpecOnSeparatePages = u.CheckBoxDBVal(Request.Form("PrintSpecOnSeparatePages"))
            msTemplateProjectNumber = u.OverrideNull(Request.Form("TemplateProjectNumber"), "")
            msApproveEmailSubject = u.OverrideBlank(Request.Form("ApproveEmailSubject"), "")
            msRejectEmailSubject = u.OverrideBlank(Request.Form("RejectEmailSubject"), "")
            msSendForApprovalEmailSubject = u.OverrideBlank(Request.Form("SendForApprovalEmailSubject"), "")
            msClientEmailSubject = u.OverrideBlank(Request.Form("ClientEmailSubject"), "")
            ' The raw pipe-delimited selection strings are kept so SelectedDD and SelectedDDSG can
            ' show the user's unsaved choices again after a postback.
            msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
            msSelectedNames = u.OverrideBlank(Request.Form("SelectedNames"))
            msSelectedKeysSG = u.OverrideBlank(Request.Form("SelectedKeysSG"))
            msSelectedNamesSG = u.OverrideBlank(Request.Form("SelectedNamesSG"))
            miSelectSpecAddList = u.OverrideBlank(Request.Form("SelectSpecAddList"), 0)
        End Sub

        ''' <summary>
        ''' Adds messages to the shared error list and returns False when that list holds any error,
        ''' including errors recorded earlier in the request, such as a non-numeric MinDays from
        ''' ReadForm.
        ''' </summary>
        Private Function ValidateForm() As Boolean
            u.Required(msRequestName, "A Request Name is required")
            u.Required(msRequestPrefix, "A Request Prefix is required")

            ' For example, DisplayProjectFields unchecked (0) with RequireProjectName checked (1)
            ' adds this error, and nothing is saved.
            If miDisplayProjectFields = 0 And miRequireProjectName = 1 Then
                u.ErrorAdd("Can not Require Project Name when not displaying Project Fields")
            End If

            If miDisplayProjectFields = 0 And miRequireProjectDescription = 1 Then
                u.ErrorAdd("Can not Require Project Description when not displaying Project Fields")
            End If

            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If

        End Function

        Private Sub Cancel()
            Response.Redirect(msListingPage)
        End Sub

        ''' <summary>
        ''' Loads one definition by key and fills every field, using 0 or an empty string for
        ''' database nulls; Update and Insert both call it after saving so the form shows the stored
        ''' row.
        ''' </summary>
        Private Sub GetData()
            d.RemoveParameters()
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, mlRequestDefKey)

            row = d.ExecuteDataRow("sptRequestDefGet")
            If d.Populated Then
                mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
                msRequestName = u.OverrideNull(row("RequestName"), "")
                mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), 0)
                msRequestPrefix = u.OverrideNull(row("RequestPrefix"), "")
                msDescription = u.OverrideNull(row("Description"), "")
                mlNextRequestNum = u.OverrideNull(row("NextRequestNum"), 0)
                msProjectDescription = u.OverrideNull(row("ProjectDescription"), "")
                miDisplayProjectFields = u.OverrideNull(row("DisplayProjectFields"), 0)
                miDisplayClientProjNbr = u.OverrideNull(row("DisplayClientProjNbr"), 0)
                miRequireProjectName = u.OverrideNull(row("RequireProjectName"), 0)
                miRequireProjectDescription = u.OverrideNull(row("RequireProjectDescription"), 0)
                miRequesterToProjectTeam = u.OverrideNull(row("RequesterToProjectTeam"), 0)
                miSendConfirmation = u.OverrideNull(row("SendConfirmation"), 0)
                msConfirmationMessage = u.OverrideNull(row("ConfirmationMessage"), "")
                miActive = u.OverrideNull(row("Active"), 0)
                miUseDefaultNameAndEmail = u.OverrideNull(row("UseDefaultNameAndEmail"), 0)
                miMinDays = u.OverrideNull(row("MinDays"), 0)
                miDisplayCampaign = u.OverrideNull(row("DisplayCampaign"), 0)
                miPrintSpecOnSeparatePages = u.OverrideNull(row("PrintSpecOnSeparatePages"), 0)
                msTemplateProjectNumber = u.OverrideNull(row("TemplateProjectNumber"), "")
                msRejectEmailSubject = u.OverrideNull(row("RejectEmailSubject"), "")
                msApproveEmailSubject = u.OverrideNull(row("ApproveEmailSubject"), "")
                msSendForApprovalEmailSubject = u.OverrideNull(row("SendForApprovalEmailSubject"), "")
                msClientEmailSubject = u.OverrideNull(row("ClientEmailSubject"), "")
                msCreatedBy = u.OverrideNull(row("CreatedBy"), "")
                ' The creation and update dates come from the CreatedByDate and LastModified
                ' columns, not from columns with the same names as the fields.
                msCreatedDate = u.OverrideNull(row("CreatedByDate"), "")
                msUpdatedBy = u.OverrideNull(row("UpdatedBy"), "")
                msUpdatedDate = u.OverrideNull(row("LastModified"), "")
                miSelectSpecAddList = u.OverrideNull(row("SelectSpecAddList"), 0)
            Else
                ClearForm()
                msErrors = d.ErrorsHTML()
            End If
        End Sub

        ''' <summary>
        ''' Saves an existing definition only when ValidateForm passes; the parameters mirror the
        ''' insert, with the key added so the procedure knows which row to change.
        ''' </summary>
        Private Sub Update()
            If ValidateForm() Then

                d.RemoveParameters()
                d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(mlRequestDefKey))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey))

                d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(msRequestName))
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
                d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(msRequestPrefix))
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription))
                d.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, u.DBValue(msProjectDescription))
                d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(mlNextRequestNum))

                d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(miDisplayProjectFields))
                d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(miDisplayClientProjNbr))
                d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(miRequireProjectName))
                d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miRequireProjectDescription))
                d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(miRequesterToProjectTeam))
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(miSendConfirmation))
                d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(msConfirmationMessage))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(miUseDefaultNameAndEmail))

                d.AddParameter("@MinDays", u.DBValue(miMinDays))
                d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(miDisplayCampaign))
                d.AddParameter("@PrintSpecOnSeparatePages", SqlDbType.TinyInt, 16, u.DBValue(miPrintSpecOnSeparatePages))
                d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 50, u.DBValue(msTemplateProjectNumber))
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msRejectEmailSubject))
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msApproveEmailSubject))
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msSendForApprovalEmailSubject))
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msClientEmailSubject))
                ' This flag is passed through OverrideBlank with a default of 0, not through
                ' DBValue like the other values.
                d.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, u.OverrideBlank(miSelectSpecAddList, 0))

                d.ExecNonQuery("sptRequestDefUpdate")

                ' A negative return value means the procedure refused the change; only -1 adds a
                ' message, and other negative values leave the form as posted with no message.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be updated")
                    End If
                Else
                    ' The save counts as successful only when the data layer also reported no
                    ' errors, and that result decides whether Page_Load rewrites the selections.
                    mbSaved = (d.ErrorCount = 0)
                    mbAddMode = False
                    msStatus = "(Updated)"
                    ' Reloading after the save replaces the posted values with what was stored,
                    ' including the updated-by fields.
                    GetData()
                    AddRefreshListScript(LIST_RequestDef)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates a new definition: it validates, allocates a custom field set for it, inserts the
        ''' row and takes the new key from an output parameter.
        ''' </summary>
        Private Sub Insert()
            If ValidateForm() Then

                ' The field set is allocated before the insert so the new row can be stored with
                ' its FieldSetKey.
                Dim LCF As New Framework.Controls.CustomFields()
                LCF.Session = s
                mlFieldSetKey = LCF.GetNewFieldSetKey("RequestDef", s.CompanyKey, msAE)
                LCF = Nothing

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
                d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(msRequestName))
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
                d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(msRequestPrefix))
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription))
                d.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, u.DBValue(msProjectDescription))
                d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(mlNextRequestNum))

                d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(miDisplayProjectFields))
                d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(miDisplayClientProjNbr))
                d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(miRequireProjectName))
                d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miRequireProjectDescription))
                d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(miRequesterToProjectTeam))
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(miSendConfirmation))
                d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(msConfirmationMessage))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(miUseDefaultNameAndEmail))

                d.AddParameter("@MinDays", u.DBValue(miMinDays))
                d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(miDisplayCampaign))
                d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(miPrintSpecOnSeparatePages))
                d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 50, u.DBValue(msTemplateProjectNumber))
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msRejectEmailSubject))
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msApproveEmailSubject))
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msSendForApprovalEmailSubject))
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(msClientEmailSubject))
                d.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, u.OverrideBlank(miSelectSpecAddList, 0))
                ' Output parameter through which the procedure returns the identity of the new
                ' row, which is read back after the call.
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                d.ExecNonQuery("sptRequestDefInsert")

                ' The return value is checked only when the call itself raised no data-layer
                ' errors; otherwise the page stays as it is.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("This value could not be added")
                        End If
                        ' Staying in add mode means the next Save tries the insert again instead
                        ' of updating a row that does not exist.
                        mbAddMode = True
                    Else
                        mlRequestDefKey = d.GetParameterValue("@oIdentity")
                        ' The new key is also kept in ViewState, in addition to the hidden field
                        ' that Page_Load writes.
                        Me.ViewState.Item("RequestDefKey") = mlRequestDefKey
                        mbAddMode = False
                        mbSaved = True
                        msStatus = "(Added)"

                        ' Loads the stored row so the form shows its audit fields, and refreshes
                        ' the listing so the new definition appears there.
                        GetData()
                        AddRefreshListScript(LIST_RequestDef)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes the definition and, when that succeeds, its custom field set, then returns to
        ''' the listing page.
        ''' </summary>
        Private Sub Delete()

            ' The definition's custom-field set is deleted once the definition row is gone.
            d.RemoveParameters()
            ' The key and field set come from the hidden fields that ReadForm read, not from the
            ' query string.
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, mlRequestDefKey)
            d.ExecNonQuery("sptRequestDefDelete")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    ' A refused delete keeps the page in edit mode on the same definition.
                    mbAddMode = False
                Else
                    d.RemoveParameters()
                    d.AddParameter("@FieldSetKey", mlFieldSetKey)
                    d.ExecNonQuery("spCF_tFieldSetDelete")

                    AddRefreshListScript(LIST_RequestDef)
                    ' Redirecting ends the request, so nothing after the dispatch in Page_Load
                    ' runs for a successful delete.
                    Response.Redirect(msListingPage)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns option HTML for the active field definitions of this company and entity, which
        ''' make up the list of fields the user can choose from.
        ''' </summary>
        Protected Function AvailableDD() As String
            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", s.CompanyKey)
            d.AddParameter("@AssociatedEntity", msAE)
            d.AddParameter("@Active", 1)

            Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey")

        End Function

        ''' <summary>
        ''' On first load the options come from the fields stored in the definition's field set; on
        ''' postback they are rebuilt from the posted lists, so unsaved choices survive a failed
        ''' save.
        ''' </summary>
        Protected Function SelectedDD() As String
            If Not Page.IsPostBack Then
                d.RemoveParameters()
                d.AddParameter("@FieldSetKey", mlFieldSetKey)
                Return u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetFieldGet"), "FieldName", "FieldDefKey")
            Else

                ' Keys and names are matched by position; for example, keys 12|7 and names
                ' Color|Size give two options, 12 for Color and 7 for Size. An empty post splits
                ' into one empty element, which gives one blank option.
                Dim alKeys() As String = Split(msSelectedKeys, "|")
                Dim alNames() As String = Split(msSelectedNames, "|")
                Dim sOptions As String = ""
                Dim iIndex As Short

                For iIndex = 0 To UBound(alKeys)
                    ' Both the value and the text are HTML-encoded, because they come straight
                    ' from the posted form.
                    sOptions &= "<option value='" & Server.HtmlEncode(alKeys(iIndex)) & "'>" & Server.HtmlEncode(alNames(iIndex)) & "</option>"
                Next

                Return sOptions
            End If

        End Function

        ''' <summary>
        ''' Returns option HTML for the company's active security groups, to be shown as the
        ''' available list.
        ''' </summary>
        Protected Function AvailableDDSG() As String
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@Active", 1)

            Return u.DDBuildDropDown(d.ExecuteDataView("sptSecurityGroupGetCompanyList"), "GroupName", "SecurityGroupKey")

        End Function

        ''' <summary>
        ''' Works like SelectedDD but for security groups: stored access rows on first load, the
        ''' posted pipe lists on postback.
        ''' </summary>
        Protected Function SelectedDDSG() As String
            If Not Page.IsPostBack Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@Entity", LIST_RequestDef)
                d.AddParameter("@EntityKey", mlRequestDefKey)
                Return u.DDBuildDropDown(d.ExecuteDataView("sptSecurityAccessGetAssigned"), "GroupName", "SecurityGroupKey")
            Else

                Dim alKeys() As String = Split(msSelectedKeysSG, "|")
                Dim alNames() As String = Split(msSelectedNamesSG, "|")
                Dim sOptions As String = ""
                Dim iIndex As Short

                For iIndex = 0 To UBound(alKeys)
                    sOptions &= "<option value='" & Server.HtmlEncode(alKeys(iIndex)) & "'>" & Server.HtmlEncode(alNames(iIndex)) & "</option>"
                Next

                Return sOptions
            End If

        End Function

        ''' <summary>
        ''' Replaces the field set's contents with the posted selection: it deletes every stored
        ''' field, then inserts the posted keys in order; it is skipped when there is no field set
        ''' key.
        ''' </summary>
        Private Sub UpdateSelected()
            If u.ErrorCount = 0 And mlFieldSetKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@FieldSetKey", mlFieldSetKey)
                d.ExecNonQuery("spCF_tFieldSetFieldDelete")

                Dim sKeys As String = u.OverrideBlank(Request.Form("SelectedKeys"))
                Dim alCFKeys() As String
                Dim lIndex As Long

                ' An empty selection exits after the delete, which leaves the field set with no
                ' fields.
                If sKeys.Trim.Length = 0 Then
                    Exit Sub
                Else
                    alCFKeys = Split(sKeys, "|")
                    ' Display order is the 1-based position in the posted list, and empty entries
                    ' are skipped; for example, 5||9 stores 5 at order 1 and 9 at order 3.
                    For lIndex = 0 To UBound(alCFKeys)
                        If alCFKeys(lIndex).Length > 0 Then
                            InsertField(alCFKeys(lIndex), lIndex + 1)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds one field to the field set at the given position; the string key passed by
        ''' UpdateSelected is converted to Long when the call is made.
        ''' </summary>
        Private Sub InsertField(ByVal FieldDefKey As Long, ByVal DisplayOrder As Long)
            d.RemoveParameters()
            d.AddParameter("@FieldSetKey", mlFieldSetKey)
            d.AddParameter("@FieldDefKey", FieldDefKey)
            d.AddParameter("@DisplayOrder", DisplayOrder)
            d.ExecNonQuery("spCF_tFieldSetFieldInsert")
        End Sub

        ''' <summary>
        ''' Replaces the security-group access for this definition in the same way: it deletes all
        ''' of the entity's rows, then inserts one row for each non-empty posted key.
        ''' </summary>
        Private Sub UpdateSelectedSG()
            If u.ErrorCount = 0 Then

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@Entity", LIST_RequestDef)
                d.AddParameter("@EntityKey", mlRequestDefKey)
                d.ExecNonQuery("sptSecurityAccessDeleteEntity")

                Dim sKeys As String = u.OverrideBlank(Request.Form("SelectedKeysSG"))
                Dim alCFKeys() As String
                Dim lIndex As Long

                ' An empty posted list leaves the definition with no assigned security groups.
                If sKeys.Trim.Length = 0 Then
                    Exit Sub
                Else
                    alCFKeys = Split(sKeys, "|")
                    For lIndex = 0 To UBound(alCFKeys)
                        If alCFKeys(lIndex).Length > 0 Then
                            InsertFieldSG(alCFKeys(lIndex))
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserts one access row that links a security group to this definition; the posted string
        ''' key is converted to Long when the call is made.
        ''' </summary>
        Private Sub InsertFieldSG(ByVal SecurityGroupKey As Long)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@Entity", LIST_RequestDef)
            d.AddParameter("@EntityKey", mlRequestDefKey)
            d.AddParameter("@SecurityGroupKey", SecurityGroupKey)
            d.ExecNonQuery("sptSecurityAccessInsert")
        End Sub

        ''' <summary>
        ''' Builds the project-template list, with a prompt option, from the ProjectTemplates list
        ''' of spInitLoad, and passes the current template number along with it.
        ''' </summary>
        Protected Function TemplateDD() As String


            d.RemoveParameters()
            d.AddParameter("@List", "ProjectTemplates")
            d.AddParameter("@CheckTime", VariantType.Null)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@UserKey", s.UserKey)
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spInitLoad"), "DisplayName", "ProjectNumber", "Select a project template"), msTemplateProjectNumber)

        End Function
    End Class

End Namespace
