' Edits one specification sheet attached to a project, together with the custom field values
' defined by the field set that picks the sheet's type. Page_Load runs on every request. On the
' first request it either clears state for adding or loads the record named in the query string.
' On a postback it reads state back from the posted form, reloads the custom fields and dispatches
' on msCommandButton to save, delete, cancel, pick a field set or print. The keys and mbAddMode
' round-trip between requests through the hidden fields written at the end of Page_Load, and
' LoadCF must run before any save so that UpdateCF works against the right field set.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework.Controls
Imports WJFramework
Imports GALTEVIO.Framework

Namespace Project

    Public Class specs
        Inherits ReportPage

        ''' <summary>
        ''' Key of the sheet being edited; 0 means no stored record yet, which drives add mode and
        ''' hides the "Print This Specification" action.
        ''' </summary>
        Protected mlSpecSheetKey As Long
        Protected msEntity As String = "Project"
        ''' <summary>
        ''' Field set (sheet type) chosen for the sheet; 0 means none chosen, which hides Save and
        ''' Cancel and skips saving before a print.
        ''' </summary>
        Protected mlFieldSetKey As Long = 0
        ''' <summary>
        ''' Key of the stored custom field values (moCF.ObjectFieldSetKey); 0 until UpdateCF or
        ''' GetData supplies one.
        ''' </summary>
        Protected mlCustomFieldKey As Long = 0
        Protected msSubject As String
        Protected msDescription As String
        Protected msClientID As String
        Protected msRequestID As String
        Protected mlRequestDefKey As Long
        Protected miStatus As Short
        ''' <summary>
        ''' Page_Load replaces this placeholder on every request with the markup from
        ''' moCF.RenderForInput.
        ''' </summary>
        Protected msCustomFields As String = "&nbsp;"
        Protected msSpecSheetDefName As String
        ''' <summary>
        ''' Recreated for the "New" command so values loaded earlier in the request are not
        ''' rendered, and set to Nothing once Page_Load has rendered it.
        ''' </summary>
        Private moCF As New GALTEVIO.Framework.Controls.CustomFields

#Region "  Web Form Designer Generated Code  "

        '''<summary>
        '''  Required method for Designer support - do not modify
        '''  the contents of this method with the code editor.
        '''</summary>
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            'Put user code to initialize the page here
            InitPage("prjviewspecs", "")  'don't add view to the page name if it's not on the menu
            ' moCF needs the session before LoadCF or UpdateCF use it.
            moCF.Session = s


            If Me.IsPostBack And mlSpecSheetKey = 0 Then
                SetProject("", True)
                GetButton("GO", "CommandButton")
            Else
                SetProject("", True)
            End If
            LoadProjectHeader("spec", False, "pages/project/Specifications.htm")


            ' A blank or absent SpecSheetKey becomes 0; on a postback ReadForm replaces this with
            ' the posted hidden value.
            mlSpecSheetKey = u.OverrideBlank(QS("SpecSheetKey", False), 0, "")

            If Not Me.IsPostBack Then
                If mlSpecSheetKey = 0 Then
                    ClearForm()
                    mbAddMode = True
                Else

                    ' GetData fills mlFieldSetKey and mlCustomFieldKey, and LoadCF depends on
                    ' both, so this order must hold.
                    GetData()
                    LoadCF()       ' load custom fields if required
                    mbAddMode = False
                End If
            Else '******** Page is being posted back, so if a button was pressed process it *********
                GetButton("Save", "CommandButton")
                ' Restores the keys and add mode from the hidden fields written at the end of the
                ' previous request.
                ReadForm()
                msListingPage = u.BuildLink("specs.aspx", "ProjectKey=" & glProjectKey, False)

                ' Loads the custom fields before the command runs, so UpdateCF inside ValidateForm
                ' reads the posted values against the loaded field set.
                LoadCF()       ' load custom fields if required

                Select Case msCommandButton
                    Case "Save"
                        If mbAddMode Then
                            Insert()
                        Else
                            Update()
                        End If
                    Case "New" : ClearForm()
                        moCF = New GALTEVIO.Framework.Controls.CustomFields
                        moCF.Session = s
                        mbAddMode = True
                    Case "Cancel" : Cancel()
                    Case "Delete" : Delete()
                    Case "GetSpecDef" : GetSpecDef()
                    Case "GO"
                        ClearForm()
                        mbAddMode = True

                    Case "PrintAll"
                        ' Pending edits are saved before printing only when a field set is chosen;
                        ' the project-wide report then runs either way.
                        If mlFieldSetKey > 0 Then
                            If mbAddMode Then
                                Insert()
                            Else
                                Update()
                            End If
                        End If
                        Me.AddParam("ProjectKey", glProjectKey)
                        RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectSpecSheet, True, Nothing)

                    Case "PrintOne"
                        If mlFieldSetKey > 0 Then
                            If mbAddMode Then
                                Insert()
                            Else
                                Update()
                            End If
                        End If

                        Me.AddParam("ProjectKey", glProjectKey)
                        ' After an Insert, this key is the new identity, so the report covers the
                        ' sheet just added.
                        Me.AddParam("SpecSheetKey", mlSpecSheetKey)
                        RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectSpecSheet, True, Nothing)

                    Case "Refresh"
                    Case Else
                        ' do nothing
                End Select
            End If

            '******** Add the action code to various buttons at the bottom of the page ********
            If s.Right("prjeditspecs") Then
                With ctlFormButtons
                    ' Save and Cancel appear only once a sheet type is chosen; New and Delete
                    ' appear only for a stored sheet.
                    If mlFieldSetKey > 0 Then
                        .AddButton(" Save ")
                        .AddButton("Cancel")
                    End If
                    If Not mbAddMode Then
                        .AddButton(" New ")
                        .AddButton("Delete")

                    End If
                    .StatusMsg = msStatus
                End With
                AddSecondButton()
            End If


            '******** Create tabs and add actions such as copy, print, and report parameters ********
            With ctlFormTabs
                .Theme = mlTheme
                .CCSection = Framework.Controls.CCSection.Project
                .AddCrumb("Specifications", "")
                If mlSpecSheetKey > 0 Then
                    .AddAction("Print This Specification", "Submit('PrintOne');", "#")
                End If
                .AddAction("Print All Specifications", "Submit('PrintAll');", "#")
                .AddAction("Copy Specifications", "CopySpecs();", "#")
            End With


            ' In add mode, focus goes to the sheet-type list because nothing else can be saved
            ' until a field set is picked.
            If mbAddMode Then
                SetFocus("FieldSetKey")
            Else
                SetFocus("Subject")
            End If

            msCustomFields = moCF.RenderForInput(False)

            ' These hidden fields carry the state that ReadForm reads back on the next postback.
            AddField("CustomFieldKey", mlCustomFieldKey)
            AddField("SpecSheetKey", mlSpecSheetKey)
            AddField("ProjectKey", glProjectKey)
            AddField("AddMode", mbAddMode)
            ' In add mode no hidden FieldSetKey is written, so the value ReadForm gets comes from
            ' another posted control with that name.
            If mbAddMode = False Then
                AddField("FieldSetKey", mlFieldSetKey)
            End If
            moCF = Nothing
        End Sub

        ''' <summary>
        ''' Stored values take precedence. With mlCustomFieldKey 0 and mlFieldSetKey 7,
        ''' ObjectFieldSetKey is 0 and FieldSetKey is 7, giving empty fields for type 7. With
        ''' mlCustomFieldKey 12, FieldSetKey is left unset and the stored set 12 is loaded. With
        ''' both keys at 0, nothing is loaded.
        ''' </summary>
        Private Sub LoadCF()
            If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
                With moCF
                    .Session = s
                    .ObjectFieldSetKey = mlCustomFieldKey
                    If mlCustomFieldKey = 0 Then
                        .FieldSetKey = mlFieldSetKey
                    End If
                    .GetData()
                End With
            End If
        End Sub

        Private Sub UpdateCF()
            If moCF.UpdateFromForm(False, True) Then
                mlCustomFieldKey = moCF.ObjectFieldSetKey
            Else
                AppendError(moCF.ErrorString)
            End If
        End Sub

        ''' <summary>
        ''' Resets only the keys, Subject and Description; msEntity, glProjectKey and mbAddMode are
        ''' left alone, so callers set add mode themselves.
        ''' </summary>
        Private Sub ClearForm()
            mlSpecSheetKey = 0
            mlFieldSetKey = 0
            mlCustomFieldKey = 0
            msSubject = Nothing
            msDescription = Nothing
        End Sub

        ''' <summary>
        ''' The posted SpecSheetKey must be present, since ToString is called on it directly.
        ''' Subject and Description are read through Request, which also searches sources other than
        ''' the form.
        ''' </summary>
        Private Sub ReadForm()
            GetButton("Save", "CommandButton")
            mlSpecSheetKey = u.OverrideBlank(Request.Form("SpecSheetKey").ToString, 0, "")
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
            mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0, "")
            mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
            msSubject = u.OverrideBlank(Request("Subject"), "")
            msDescription = u.OverrideBlank(Request("Description"), "")
        End Sub

        ''' <summary>
        ''' UpdateCF runs before the error count is checked, so the custom field values are
        ''' processed even when Subject is missing.
        ''' </summary>
        Private Function ValidateForm() As Boolean
            u.Required(msSubject, "A Subject is required")
            UpdateCF()
            If u.ErrorCount > 0 Then
                Return False
            End If
            Return True
        End Function

        Private Sub Cancel()
            ' Discards the posted edits by reloading the stored record.
            GetData()
        End Sub

        ''' <summary>
        ''' glProjectKey is also taken from the row's EntityKey, so the stored record's project
        ''' replaces any project set earlier in the request.
        ''' </summary>
        Private Sub GetData()
            d.RemoveParameters(False)
            d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, mlSpecSheetKey, 0, 0)
            row = d.ExecuteDataRow("sptSpecSheetGet")

            If d.Populated Then
                mlSpecSheetKey = u.OverrideNull(row.Item("SpecSheetKey"), 0)
                msEntity = u.OverrideNull(row.Item("Entity"), "")
                glProjectKey = u.OverrideNull(row.Item("EntityKey"), 0)
                mlFieldSetKey = u.OverrideNull(row.Item("FieldSetKey"), 0)
                mlCustomFieldKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
                msSubject = u.OverrideNull(row.Item("Subject"), "")
                msDescription = u.OverrideNull(row.Item("Description"), "")
            Else
                ClearForm()
                msErrors = d.ErrorsHTML
            End If
        End Sub

        ''' <summary>
        ''' Only Subject and Description change here; the custom values were handled by UpdateCF in
        ''' ValidateForm. A return of -1 adds a message, other negative returns add none, and
        ''' success reloads the record through GetData.
        ''' </summary>
        Private Sub Update()
            If s.Right("prjeditspecs") AndAlso ValidateForm() Then

                d.RemoveParameters(False)
                d.AddParameter("@SpecSheetKey", SqlDbType.Int, 16, u.DBValue(mlSpecSheetKey), 0, 0)
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject), 0, 0)
                ' The declared size follows the text length; Len of Nothing is 0 in Visual Basic.
                d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription), 0, 0)
                d.AddParameter("@UserKey", s.UserKey, 0, 0)

                d.ExecNonQuery("sptSpecSheetUpdate")

                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be updated")
                    End If

                Else
                    mbAddMode = False
                    msStatus = "(Updated)"
                    ' The project row supplies the project number written to the event log.
                    Dim prow As DataRow = f.GetProjectRow(glProjectKey)
                    f.LogEvent(s.CompanyKey, s.UserKey, "Project", mlSpecSheetKey, "Specification Updated", glProjectKey, msSubject & " Specification was updated", CStr(prow("ProjectNumber")), "", 0)
                    GetData()
                    AddRaiseEventScript("projectSpecs")
                End If
            End If
        End Sub

        Private Sub Insert()
            If s.Right("prjeditspecs") AndAlso ValidateForm() Then
                d.RemoveParameters(False)
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity, 0, 0)
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(glProjectKey), 0, 0)
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey), 0, 0)
                d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject), 0, 0)
                d.AddParameter("@Description", SqlDbType.Text, Len(msDescription), u.DBValue(msDescription), 0, 0)
                d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptSpecSheetInsert")
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("This value could not be added")
                        End If
                        mbAddMode = True
                    Else
                        ' Any later command in the same request, such as PrintOne, uses this new
                        ' key.
                        mlSpecSheetKey = d.GetParameterValue("@oIdentity")
                        ViewState.Add("SpecSheetKey", mlSpecSheetKey)
                        Dim prow As DataRow = f.GetProjectRow(glProjectKey)
                        f.LogEvent(s.CompanyKey, s.UserKey, "Project", mlSpecSheetKey, "Specification Added", glProjectKey, msSubject & " Specification was add to project", CStr(prow("ProjectNumber")), "", 0)

                        mbAddMode = False
                        msStatus = "(Added)"
                        GetData()
                        AddRaiseEventScript("projectSpecs")
                    End If
                End If


            End If
        End Sub

        ''' <summary>
        ''' d is replaced by the result of DeleteSpecifications, which gets both the custom field
        ''' key and the sheet key. On success the page raises "projectSpecs" and adds the close
        ''' script; a failure keeps mbAddMode False so New and Delete stay visible.
        ''' </summary>
        Private Sub Delete()
            If Not s.Right("prjeditspecs") Then Exit Sub
            Dim moSpec As New Specification
            d = moSpec.DeleteSpecifications(mlCustomFieldKey, mlSpecSheetKey)
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    mbAddMode = False
                Else
                    Dim prow As DataRow = f.GetProjectRow(glProjectKey)
                    f.LogEvent(s.CompanyKey, s.UserKey, "Project", mlSpecSheetKey, "Specification Deleted", glProjectKey, msSubject & " Specification was deleted", CStr(prow("ProjectNumber")), "", 0)
                    AddRaiseEventScript("projectSpecs")
                    AddCloseScript()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Picking a sheet type sets Subject to the field set's name and reloads the custom fields
        ''' for that set; a key of 0 changes nothing.
        ''' </summary>
        Private Sub GetSpecDef()
            Dim row As DataRow

            If mlFieldSetKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@FieldSetKey", mlFieldSetKey, 0, 0)
                row = d.ExecuteDataRow("spCF_tFieldSetGet")
                If d.Populated Then
                    msSubject = u.OverrideNull(row.Item("FieldSetName"))
                    LoadCF()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Turns an empty string into Nothing. A Nothing argument fails at .Length, and with no
        ''' declared return type the function returns Object.
        ''' </summary>
        Protected Function CheckLength(ByVal sContent As String)
            If sContent.Length = 0 Then
                Return Nothing
            Else
                Return sContent
            End If
        End Function

        ''' <summary>
        ''' Lists the active field sets for s.CompanyKey whose associated entity is "Spec", with the
        ''' current mlFieldSetKey preselected; 0 leaves the prompt entry "Select a Type of
        ''' Specification Sheet" shown.
        ''' </summary>
        Protected Function SpecDefDD() As String
            d.RemoveParameters(False)
            d.AddParameter("@OwnerEntityKey", s.CompanyKey, 0, 0)
            d.AddParameter("@AssociatedEntity", "Spec", 0, 0)
            d.AddParameter("@Active", 1, 0, 0)
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey", "Select a Type of Specification Sheet", ""), mlFieldSetKey)
        End Function

    End Class
End Namespace
