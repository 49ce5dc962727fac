' Shows, creates and edits one form record that belongs to a form definition, together with its
' custom fields, attachments, links and email notifications. Page_Load loads the definition
' settings first, then on a first request either clears the page for a new form or runs a queued
' link or attachment deletion and loads the record. On a postback it rebuilds state from the
' posted fields and dispatches on the command button. Save runs Insert or Update, closes or
' reopens the form when the Completed box changed, reloads the record, saves custom fields and
' sends notifications, and each later step runs only while the error count is zero. All methods
' share the module-level fields, and state survives between requests in the hidden fields
' registered at the end of Page_Load.
Imports GALTEVIO.Framework

Namespace Forms
    Public Class form_detail
        Inherits GALTEVIO.Framework.ReportPage

        ''' <summary>
        ''' Key of the form record on the page; zero means a new, unsaved form, and Insert sets it
        ''' from the identity returned by sptFormInsert.
        ''' </summary>
        Protected mlFormKey As Long
        Protected mlFormDefKey As Long
        Protected mlCompanyKey As Long
        Protected mlProjectKey As Long
        Protected mlTaskKey As Long
        Protected mlFormNumber As Long
        ''' <summary>
        ''' User key of the author, compared with the session user to decide edit rights,
        ''' custom-field author enforcement, delete rights and whether the author is mailed.
        ''' </summary>
        Protected mlAuthor As Long
        ''' <summary>
        ''' Dates are held as strings; GetData treats any non-empty closed date as a closed form.
        ''' </summary>
        Protected mdteDateCreated As String
        Protected mdteDateClosed As String
        Protected mlAssignedTo As Long
        Protected msSubject As String
        Protected mdteDueDate As String
        ''' <summary>
        ''' Priority code matching PriorityDD: 1 High, 2 Medium, 3 Low; ClearForm starts new forms
        ''' at 2.
        ''' </summary>
        Protected miPriority As Integer
        ''' <summary>
        ''' Key of this form's own custom-field set; zero means none is saved yet, so LoadCF falls
        ''' back to the definition's mlFieldSetKey and UpdateCF writes the new key back to tForm.
        ''' </summary>
        Protected mlCustomFieldKey As Long
        Protected mlContactCompanyKey As Long
        Protected msProjectNumber As String
        Protected msTaskID As String
        Protected msAuthorName As String
        Protected msContactCompanyName As String
        Protected msAssignedUser As String
        Protected msTaskName As String
        Protected msFormDefName As String
        Protected msFormName As String
        Protected msFormPrefix As String
        Protected msDescription As String
        Protected miWorkingLevel As Integer
        ''' <summary>
        ''' A value of 1 marks a tracking form, which ValidateForm will not save without an
        ''' assignee.
        ''' </summary>
        Protected miFormType As Integer
        Protected miActive As Integer
        ''' <summary>
        ''' Definition flags copied as 0/1 integers in GetFormDefData; the edit-rights check and the
        ''' notification recipients are decided from them.
        ''' </summary>
        Protected miOnlyAuthorCanClose As Integer
        Protected miOnlyAuthorEditDate As Integer
        Protected miOnlyAuthOrAssignCanEdit As Integer
        Protected miNotifyAssignee As Integer
        Protected miNotifyAuthorOnClose As Integer
        Protected miNotifyAuthorOnUpdate As Integer
        Protected miOnlyAuthorEdit As Integer
        Protected msDisplayColor As String
        Private moCF As New GALTEVIO.Framework.Controls.CustomFields
        Protected msCustomFields As String
        Protected mlFieldSetKey As Long
        ''' <summary>
        ''' Decided once per request in Page_Load and read by the tabs, the buttons, the links and
        ''' the attachment grid's Delete column.
        ''' </summary>
        Protected mbAllowEdit As Boolean
        Protected Attachments As GALTEVIO.Framework.Controls.DataGrid
        Protected tblAttachments As System.Web.UI.HtmlControls.HtmlTable
        Protected msLinks As String = ""
        ''' <summary>
        ''' Posted state of the Completed box; GetData also sets it from the closed date.
        ''' </summary>
        Protected miCompleted As Int16
        Protected mbFormClosed As Boolean
        ''' <summary>
        ''' Completed value at the time the page was rendered, returned through the CurrentCompleted
        ''' hidden field, so Save can tell whether the box was changed.
        ''' </summary>
        Protected miCurrentCompleted As Int16
        Protected mbMobile As Boolean
		Private msAssignedToEmail As String
		Private msAuthorEmail As String
		Private mlCurrentAssignedTo As Long
        ''' <summary>
        ''' Set to 2 after a close and 3 after a reopen during Save, and passed as the Action value
        ''' to the page that builds the email body.
        ''' </summary>
        Protected miAction As Int16 = 1 'internal key for the notification basically so we can tell the difference between a status update, a closure, and a reopening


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
        ''' Definition settings load before anything that reads miWorkingLevel, miFormType or the
        ''' notify flags; record state then comes from the query string on a first request and from
        ''' posted fields on a postback.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            UsingCalendar = True
            DualModeQS = True
            InitPage("formuse", "")
            moCF.Session = s

            ' Any non-zero mobile query value turns mobile mode on.
            mbMobile = (u.OverrideBlank(Request.QueryString("mobile"), CLng(0), "") <> 0)

            ' A company passed on the query string preselects the contact company, and its name is
            ' looked up only when a key was given.
            mlContactCompanyKey = u.OverrideBlank(QS("CompanyKey", False), CLng(0), "")
            If mlContactCompanyKey <> 0 Then msContactCompanyName = f.GetCompanyName(mlContactCompanyKey)
            mlFormKey = u.OverrideBlank(QS("FormKey", False), CLng(0), "")
            mlFormDefKey = u.OverrideBlank(QS("FormDefKey", False), CLng(0), "")
            msProjectNumber = u.OverrideBlank(QS("ProjectNumber", False))
            msTaskID = u.OverrideBlank(QS("TaskID", False), "")
            mlTaskKey = u.OverrideBlank(QS("TaskKey", False), CLng(0), "")

            ' The listing link returns to the forms list for this same definition.
            msListingPage = u.BuildLink("forms.aspx", "FormDefKey=" & mlFormDefKey, False)

            ' When only FormKey is supplied, GetFormDefData first calls GetData to learn the
            ' definition key from the record.
            GetFormDefData()



            SetFocus("Subject")

            If Not IsPostBack Then

                ' A new form starts from defaults; project-level forms can be prefilled from
                ' ProjectKey and then from TaskKey or TaskID.
                If mlFormKey = 0 Then
                    ClearForm()
                    If miWorkingLevel = 2 Then
                        mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), CLng(0), "")
                        If mlProjectKey > 0 Then
                            msProjectNumber = f.GetProjectNumber(mlProjectKey)
                            If mlTaskKey > 0 Then
                                msTaskName = f.GetTaskName(mlTaskKey)
                            Else
                                ' With no TaskKey, the task is resolved from its ID within the
                                ' project, e.g. ProjectKey=12 and TaskID=A1 give the key of task
                                ' A1 on project 12.
                                If msTaskID.Length > 0 Then
                                    mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, TaskRestriction.None, -1)
                                    msTaskName = f.GetTaskName(mlTaskKey)
                                End If
                            End If
                        End If
                    End If
                    ' Add mode is written to the AddMode hidden field so that the next Save
                    ' inserts instead of updating.
                    mbAddMode = True
                Else
                    ' DL and DA come from the delete links this page builds; they run before
                    ' GetData so the reloaded record, links and attachments no longer show the
                    ' deleted item.
                    Select Case u.OverrideBlank(QS("Action", False))
                        Case "DL"
                            f.DeleteLink(u.OverrideBlank(QS("LinkKey", False), CLng(0), ""))
                        Case "DA"
                            f.DeleteAttachment(u.OverrideBlank(QS("AttachmentKey", False), CLng(0), ""), s.CompanyKey, s.UserKey)
                    End Select
                    GetData()
                    mbAddMode = False
                End If

                ' Runs after the record is known because the field set and author enforcement
                ' depend on mlCustomFieldKey and mlAuthor.
                LoadCF()

            Else

                ' Posted fields restore the keys first, LoadCF then picks the field set from them,
                ' and ReadFromForm lays the posted custom values over it.
                ReadForm()
                LoadCF()
                moCF.ReadFromForm()

                ' Dispatch on the posted command, for example Submit('Print') from the Print
                ' action.
                Select Case msCommandButton
                    Case "Save"
                        If mbAddMode Then
                            Insert()        ' The Insert() method can switch AddMode to False if successful
                        Else
                            Update()
                        End If


                        ' Close or reopen runs only after a clean save; e.g. CurrentCompleted=0
                        ' with Completed=1 calls CloseForm and sets the action to 2.
                        If u.ErrorCount = 0 Then
                            'If the completed status changed, send their email.
                            If miCompleted = 1 And miCurrentCompleted = 0 Then
                                CloseForm()
                                miAction = 2
                            End If
                            If miCompleted = 0 And miCurrentCompleted = 1 Then
                                ReopenForm()
                                miAction = 3
                            End If

                            ' Reloading picks up the closed date, display names and the author and
                            ' assignee emails that SendNotifications needs.
                            GetData()

                        End If

                        If u.ErrorCount = 0 Then
                            ' Custom fields are saved with validation after the insert, so a new
                            ' form already has a key for UpdateCF to write against.
                            UpdateCF(True)
                        End If
                        If u.ErrorCount = 0 Then
                            SendNotifications()
                        End If

                    ' ClearForm on a postback also clears assignee, company, project and task.
                    Case "New"
                        ClearForm()
                        mbAddMode = True

                    Case "Cancel"
                        Cancel()
                    Case "Delete"
                        Delete()

                    ' A picker posted a new key; the display name is refreshed, and custom fields
                    ' are saved without validation.
                    Case "ChangeAssignTo"
                        msAssignedUser = f.GetUserName(mlAssignedTo)
                        If u.ErrorCount = 0 Then UpdateCF(False)
                    Case "ChangeCompany"
                        msContactCompanyName = f.GetCompanyName(mlContactCompanyKey)
                        If u.ErrorCount = 0 Then UpdateCF(False)
                    Case "ChangeTask"
                        msTaskName = f.GetTaskName(mlTaskKey)
                    Case "RemoveUser"
                        mlAssignedTo = 0
                        msAssignedUser = ""
                    Case "RemoveCompany"
                        mlContactCompanyKey = 0
                        msContactCompanyName = ""
                        If u.ErrorCount = 0 Then UpdateCF(False)
                    Case "RemoveTask"
                        mlTaskKey = 0
                        msTaskName = ""
                        If u.ErrorCount = 0 Then UpdateCF(False)
                    ' The report receives the current form key as its only parameter.
                    Case "Print"
                        AddParam("FormKey", CStr(mlFormKey))
                        RunReport("rptForm")
                End Select
            End If

            If mbAddMode Then
                mbAllowEdit = True
            Else
                ' With the flag at 1, only the author or assignee may edit; e.g. author 5,
                ' assignee 9 and session user 7 give read-only. At 0 anyone may edit, and any
                ' other value gives read-only.
                If (miOnlyAuthOrAssignCanEdit = 1 And (mlAssignedTo = s.UserKey Or mlAuthor = s.UserKey)) Or (miOnlyAuthOrAssignCanEdit = 0) Then
                    mbAllowEdit = True
                Else
                    mbAllowEdit = False
                End If
            End If

            If Not mbAddMode Then
                If mbAllowEdit Then
                    ' Editable forms pass an Action=DL query so each link gets a delete link that
                    ' comes back to this page.
                    msLinks = f.GetLinks("Forms", mlFormKey, mlTheme, "Action=DL&FormKey=" & CStr(mlFormKey) & "&FormDefKey=" & mlFormDefKey, "formlabel")
                Else
                    msLinks = f.GetLinks("Forms", mlFormKey, mlTheme, "", "formlabel")
                End If
            End If

			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = Framework.Controls.CCSection.Staff
				.AddCrumb(msFormName, "")
				' Saved forms get a Print action; the Notifications tab and Add Attachment action
				' appear only when the user may edit.
				If Not mbAddMode Then
					If mbAllowEdit Then
						.AddSelectedTab(msFormName, 80)
						.AddTab("Notifications", u.BuildLink("form_otherinfo.aspx", "FormDefKey=" & mlFormDefKey & "&FormKey=" & CStr(mlFormKey), False), 80, False)
						.AddAction("Add Attachment", "AddAttachment();", "#")
					End If

					.AddAction("Print", "Submit('Print');", "#")

				End If
			End With

			If mbAllowEdit Then
                ctlFormButtons.AddButton(" Save ")
                ctlFormButtons.AddButton(" Cancel ")
            End If

            ' New needs the formadd right; Delete is offered to the author with formdelete, or to
            ' anyone with nonauthorformdelete.
            If Not mbAddMode Then
                Dim bDelete As Boolean = False
                If s.Right("formadd") Then ctlFormButtons.AddButton(" New ")

                If mlAuthor = s.UserKey And Not mbAddMode And s.Right("formdelete") Then
                    bDelete = True
                End If

                If Not mbAddMode And s.Right("nonauthorformdelete") Then
                    bDelete = True
                End If

                If bDelete Then ctlFormButtons.AddButton(" Delete ")
            End If

            AddSecondButton()

            ' Rendered after the commands so the inputs show the latest loaded or saved values.
            msCustomFields = moCF.RenderForInput(False)
            ' Must follow the edit-rights decision because the grid drops its Delete column for
            ' read-only users.
            GetAttachments()

            ' These hidden fields carry state to the next postback, where ReadForm reads them
            ' back; subject, due date, priority, project number and Completed come from the
            ' visible inputs instead.
            RegisterHiddenField("AddMode", CStr(mbAddMode))
            RegisterHiddenField("FormKey", CStr(mlFormKey))
            RegisterHiddenField("FormDefKey", CStr(mlFormDefKey))
            RegisterHiddenField("Author", CStr(mlAuthor))
            RegisterHiddenField("AssignedTo", CStr(mlAssignedTo))
            RegisterHiddenField("AssignedUserName", msAssignedUser)
            RegisterHiddenField("FormNumber", CStr(mlFormNumber))
            RegisterHiddenField("CustomFieldKey", CStr(mlCustomFieldKey))
            RegisterHiddenField("DateCreated", mdteDateCreated)
            RegisterHiddenField("DateClosed", mdteDateClosed)
            RegisterHiddenField("ContactCompanyKey", CStr(mlContactCompanyKey))
            RegisterHiddenField("AuthorName", msAuthorName)
            RegisterHiddenField("ContactCompanyName", msContactCompanyName)
            ' Stores the rendered completed state, so the next Save can compare it with the posted
            ' Completed box.
            RegisterHiddenField("CurrentCompleted", CStr(CInt(miCompleted)))
			RegisterHiddenField("CurrentAssignedTo", CStr(mlCurrentAssignedTo))
            RegisterHiddenField("TaskName", msTaskName)
            RegisterHiddenField("TaskKey", CStr(mlTaskKey))
			RegisterHiddenField("ProjectKey", CStr(mlProjectKey))

        End Sub

        ''' <summary>
        ''' Resets to new-form defaults with the session user as author. Assignee, company, project
        ''' and task are cleared only on a postback, so first-request query prefills survive.
        ''' </summary>
        Private Sub ClearForm()

            mlFormKey = 0
            mlFormNumber = 0
            mlAuthor = s.UserKey
            If IsPostBack Then
                mlAssignedTo = 0
                msAssignedUser = ""
                msContactCompanyName = ""
                mlContactCompanyKey = 0
                msProjectNumber = ""
                msTaskID = ""
                mlTaskKey = 0
                msTaskName = ""
                mlProjectKey = 0
            End If
            msSubject = Nothing
            mdteDueDate = ""
            miPriority = 2
            mlCustomFieldKey = 0
            ' Clearing the object field set before LoadCF makes the custom fields come from the
            ' definition's field set.
            moCF.ObjectFieldSetKey = 0
            LoadCF()

        End Sub
        ''' <summary>
        ''' Rebuilds all page state from the posted visible inputs and hidden fields, because no
        ''' record is reloaded on a postback unless a command asks for it.
        ''' </summary>
        Private Sub ReadForm()
            GetButton("Save", "CommandButton")

            ' AddMode comes back as the string written by CStr(mbAddMode) in Page_Load.
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
            mlFormKey = u.OverrideBlank(Request.Form("FormKey"), CLng(0), "")
            mlFormDefKey = u.OverrideBlank(Request.Form("FormDefKey"), CLng(0), "")
            msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
            mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), CLng(0), "")
            mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), CLng(0), "")
            msTaskName = u.OverrideBlank(Request.Form("TaskName"))

            mlFormNumber = u.OverrideBlank(Request.Form("FormNumber"), CLng(0), "")
            mlAuthor = u.OverrideBlank(Request.Form("Author"), CLng(0), "")
            mdteDateCreated = u.ToSystemDate(Request.Form("DateCreated"), "", -1)
            mdteDateClosed = u.ToSystemDate(Request.Form("DateClosed"), "", -1)
            mlAssignedTo = u.OverrideBlank(Request.Form("AssignedTo"), CLng(0), "")
            msAssignedUser = u.OverrideBlank(Request.Form("AssignedUserName"), "")
            msSubject = u.OverrideBlank(Request.Form("Subject"), "")
            mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "", -1)
            miPriority = CInt(u.OverrideBlank(Request.Form("Priority"), CLng(0), ""))
            mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), CLng(0), "")
            mlContactCompanyKey = u.OverrideBlank(Request.Form("ContactCompanyKey"), CLng(0), "")
            msAuthorName = u.OverrideBlank(Request.Form("AuthorName"), "")
            msContactCompanyName = u.OverrideBlank(Request.Form("ContactCompanyName"), "")
            miCompleted = CShort(u.OverrideBlank(Request.Form("Completed"), CLng(0), ""))

            miCurrentCompleted = CShort(u.OverrideBlank(Request.Form("CurrentCompleted"), CLng(0), ""))
        End Sub

        ''' <summary>
        ''' Checks project, task, assignee and due date and records a message for each problem; it
        ''' returns False whenever the error count is above zero, including errors recorded earlier
        ''' in the request.
        ''' </summary>
        Private Function ValidateForm() As Boolean
            If miWorkingLevel = 2 Then
                If msProjectNumber.Length > 0 Then
                    ' The project is checked against the assignee when one is set, otherwise
                    ' against the session user.
                    If mlAssignedTo = 0 Then
                        mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey)
                    Else
                        mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, mlAssignedTo)
                    End If
                    If mlProjectKey = 0 Then
                        u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.. ")
                    Else
                        ' A task ID is looked up only when no task key is set yet; an unknown ID
                        ' is reported as an error.
                        If mlTaskKey = 0 And msTaskID.Length > 0 Then
                            mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, miTaskLookupRestrict)
                            If mlTaskKey = 0 Then u.ErrorAdd("The task ID specified is not valid")
                        End If
                    End If
                Else
                    u.ErrorAdd("A project number is required on a project level form")
                End If
            End If
            If miFormType = 1 Then
                If mlAssignedTo = 0 Then u.ErrorAdd("You must assign a person to this tracking form")
            End If
            If mdteDueDate.Length > 0 Then u.ValidateDate(mdteDueDate, "The due date is not a valid date format")

            If u.ErrorCount > 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Posted edits are discarded by reloading the stored record.
        ''' </summary>
        Private Sub Cancel()
            GetData()
        End Sub

        ''' <summary>
        ''' Loads the record for mlFormKey through sptFormGet; when no row comes back, the page
        ''' resets to a new form through ClearForm.
        ''' </summary>
        Private Sub GetData()
            d.RemoveParameters(False)
            d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)
            row = d.ExecuteDataRow("sptFormGet")
            If d.Populated Then
                mlFormKey = u.OverrideNull(row("FormKey"), CLng(0))
                mlFormDefKey = u.OverrideNull(row("FormDefKey"), CLng(0))
                msProjectNumber = u.OverrideNull(row("ProjectNumber"))
                msTaskName = u.OverrideNull(row("TaskName"))
                mlTaskKey = u.OverrideNull(row("TaskKey"), CLng(0))
                mlFormNumber = u.OverrideNull(row("FormNumber"), CLng(0))
                mlAuthor = u.OverrideNull(row("Author"), CLng(0))
                msAuthorName = u.OverrideNull(row("AuthorName"))
                mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
                mdteDateClosed = u.OverrideNull(row("DateClosed"), "")
                mlAssignedTo = u.OverrideNull(row("AssignedTo"), CLng(0))
                msSubject = u.OverrideNull(row("Subject"), "")
                mdteDueDate = u.OverrideNull(row("DueDate"), "")
                miPriority = CInt(u.OverrideNull(row("Priority"), CLng(0)))
                mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), CLng(0))
                mlContactCompanyKey = u.OverrideNull(row("ContactCompanyKey"), CLng(0))
                mlProjectKey = u.OverrideNull(row("ProjectKey"), CLng(0))
                msContactCompanyName = u.OverrideNull(row("ContactCompanyName"), "")
                msAssignedUser = u.OverrideNull(row("AssignedUserName"), "")
                msAuthorEmail = u.OverrideNull(row("AuthorEmail"), "")
				msAssignedToEmail = u.OverrideNull(row("AssignedToEmail"), "")
            Else
                ClearForm()
            End If

            'IF THERE IS A CLOSE DATE, WE KNOW THE FORM IS CLOSED AND CANNOT BE EDITED.
            If Len(mdteDateClosed) > 0 Then
                mbFormClosed = True
                miCompleted = 1
            Else
                mbFormClosed = False
                miCompleted = 0
            End If
        End Sub

        ''' <summary>
        ''' Saves the editable fields only when validation passes; a -1 return adds a message, other
        ''' negative returns add none, and success leaves add mode and tells the button bar.
        ''' </summary>
        Private Sub Update()
            If ValidateForm() Then
                d.RemoveParameters(False)
                d.AddParameter("@FormKey", SqlDbType.Int, u.DBValue(mlFormKey))
                d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(mlProjectKey, CLng(0)))
                d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(mlTaskKey))
                d.AddParameter("@AssignedTo", SqlDbType.Int, u.DBValue(mlAssignedTo, CLng(0)))
                d.AddParameter("@ContactCompanyKey", SqlDbType.Int, u.DBValue(mlContactCompanyKey, CLng(0)))
                d.AddParameter("@Subject", SqlDbType.VarChar, 150, u.DBValue(msSubject), 0, 0)
                d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(mdteDueDate))
                d.AddParameter("@Priority", SqlDbType.SmallInt, u.DBValue(miPriority))

                d.ExecNonQuery("sptFormUpdate")

                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
                Else
                    mbAddMode = False
                    ctlFormButtons.Updated()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserts only when validation passes, always with the session user as author. On success
        ''' the identity becomes mlFormKey, so CloseForm, UpdateCF and the notifications target the
        ''' new record.
        ''' </summary>
        Private Sub Insert()
            If ValidateForm() Then
                d.RemoveParameters(False)
                d.AddParameter("@FormDefKey", SqlDbType.Int, mlFormDefKey)
                d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
                d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(mlProjectKey, CLng(0)))
                d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(mlTaskKey, CLng(0)))
                d.AddParameter("@Author", SqlDbType.Int, s.UserKey)
                d.AddParameter("@AssignedTo", SqlDbType.Int, u.DBValue(mlAssignedTo))
                d.AddParameter("@Subject", SqlDbType.VarChar, 150, u.DBValue(msSubject), 0, 0)
                d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(mdteDueDate))
                d.AddParameter("@Priority", SqlDbType.SmallInt, u.DBValue(miPriority))
                d.AddParameter("@ContactCompanyKey", SqlDbType.Int, u.DBValue(mlContactCompanyKey))
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptFormInsert")
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
                        ' A failed insert keeps add mode, so the next Save tries to insert again.
                        mbAddMode = True
                    Else
                        mlFormKey = d.GetIdentity("@oIdentity")
                        mbAddMode = False
                        ctlFormButtons.Added()
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes the form's attachments first and then the form; only a non-negative return runs
        ''' the close script.
        ''' </summary>
        Private Sub Delete()
            f.DeleteAttachments("Forms", mlFormKey, s.CompanyKey, s.UserKey)
            d.RemoveParameters(False)
            d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)
            d.ExecNonQuery("sptFormDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
                    mbAddMode = False
                Else
                    AddCloseScript()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Loads the definition's name, working level, type and flags for the session user, and
        ''' runs the close script when there is no row or the definition belongs to another company.
        ''' </summary>
        Private Sub GetFormDefData()
            If mlFormDefKey = 0 And mlFormKey > 0 Then
                GetData()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@FormDefKey", SqlDbType.Int, mlFormDefKey)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            row = d.ExecuteDataRow("sptFormDefGetDetails")
            If row Is Nothing Then
                AddCloseScript()
            ElseIf d.Populated Then
                If row("CompanyKey") <> s.CompanyKey Then AddCloseScript()

                msFormName = u.OverrideNull(row("FormName"), "")
                msFormPrefix = u.OverrideNull(row("FormPrefix"), "")
                msDescription = u.OverrideNull(row("Description"), "")

                miWorkingLevel = CInt(u.OverrideNull(row("WorkingLevel"), CLng(0)))
                miFormType = CInt(u.OverrideNull(row("FormType"), CLng(0)))
                miActive = CInt(u.OverrideNull(row("Active"), CLng(0)))
                miOnlyAuthorCanClose = CInt(u.OverrideNull(row("OnlyAuthorCanClose"), CLng(0)))
                miOnlyAuthorEditDate = CInt(u.OverrideNull(row("OnlyAuthorEditDate"), CLng(0)))
                miOnlyAuthOrAssignCanEdit = CInt(u.OverrideNull(row("OnlyAuthOrAssignCanEdit"), CLng(0)))
                miNotifyAssignee = CInt(u.OverrideNull(row("NotifyAssignee"), CLng(0)))
                miNotifyAuthorOnClose = CInt(u.OverrideNull(row("NotifyAuthorOnClose"), CLng(0)))
                miNotifyAuthorOnUpdate = CInt(u.OverrideNull(row("NotifyAuthorOnUpdate"), CLng(0)))
                miOnlyAuthorEdit = CInt(u.OverrideNull(row("OnlyAuthorEdit"), CLng(0)))
                ' Definition field set used by LoadCF while the form has no custom-field set of
                ' its own.
                mlFieldSetKey = u.OverrideNull(row("FieldSetKey"), CLng(0))
            End If

        End Sub
        ''' <summary>
        ''' The page variables give the grid the keys it needs for its row links; the table is
        ''' hidden when the query returns no attachments.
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
        ''' Marks the form closed in the database; the GetData that follows Save recomputes
        ''' miCompleted from the stored closed date.
        ''' </summary>
        Private Sub CloseForm()
            d.RemoveParameters(False)
            d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)
            d.ExecNonQuery("sptFormCloseForm")
            miCompleted = 1
        End Sub

        ''' <summary>
        ''' Reopens the form in the database; the GetData that follows Save sees no closed date and
        ''' sets miCompleted to 0.
        ''' </summary>
        Private Sub ReopenForm()
            d.RemoveParameters(False)
            d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)
            d.ExecNonQuery("sptFormReopen")
            miCompleted = 0
        End Sub

        ''' <summary>
        ''' Builds the assignee options for the company, project and working level and preselects
        ''' the current assignee.
        ''' </summary>
        Protected Function AssignedToDD() As String

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@Mode", SqlDbType.Int, miWorkingLevel)
            d.AddParameter("@UserKey", mlAssignedTo, 0, 0)

            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptFormGetAvailUsers"), "FullName", "UserKey", ""), CStr(mlAssignedTo))

        End Function
        
        ''' <summary>
        ''' A priority of 2 selects Medium; any value outside 1 to 3 leaves no option chosen by this
        ''' call.
        ''' </summary>
        Protected Function PriorityDD() As String
            Return u.DDSetSelected("<option value='1'>High</option>" _
                & "<option value='2'>Medium</option>" _
                & "<option value='3'>Low</option>", CStr(miPriority))
        End Function
        ''' <summary>
        ''' Author enforcement is off only for the author. A form that has its own set
        ''' (mlCustomFieldKey non-zero) loads that set; otherwise the definition set mlFieldSetKey
        ''' is used.
        ''' </summary>
        Private Sub LoadCF()

            moCF.Session = s

            If mlAuthor = s.UserKey Then
                moCF.EnforceOnlyAuthorEdit = False
            Else
                moCF.EnforceOnlyAuthorEdit = True
            End If

            If mlCustomFieldKey = 0 Then
                moCF.FieldSetKey = mlFieldSetKey
            Else
                moCF.ObjectFieldSetKey = mlCustomFieldKey
            End If

            moCF.GetData()
        End Sub
        ''' <summary>
        ''' Saves custom fields, with validation only when asked. Added is captured before
        ''' UpdateFromForm because that call can create the set, and the new key is written to tForm
        ''' only that first time; a failure appends the custom-field errors.
        ''' </summary>
        Private Sub UpdateCF(ByVal ValidateForm As Boolean)

            Dim Added As Boolean
            If mlCustomFieldKey = 0 Then Added = True
            If moCF.UpdateFromForm(False, ValidateForm) Then
                mlCustomFieldKey = moCF.ObjectFieldSetKey
                If Added Then
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "Update tForm Set CustomFieldKey = " & mlCustomFieldKey & " Where FormKey = " & mlFormKey, True)
                End If
            Else
                AppendError(moCF.ErrorString)
            End If

        End Sub

        ''' <summary>
        ''' Builds the body from email_form.aspx with the current action code, then adds the
        ''' assignee and author by the definition's notify flags, skipping whoever is the session
        ''' user. It also adds every subscriber from sptFormGetSubscriptions.
        ''' </summary>
        Public Sub SendNotifications()

            Dim oSMTP As New Framework.SMTP(s, Nothing)

            If oSMTP.GetBodyFromPage(s.CompanyKey, "forms", u.BuildLink("email_form.aspx", "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&FormKey=" & mlFormKey & "&Action=" & miAction, False), False, True) Then

                If miNotifyAssignee = 1 And mlAssignedTo <> s.UserKey Then oSMTP.AddTo(msAssignedToEmail, "")
                If miNotifyAuthorOnUpdate = 1 And mlAuthor <> s.UserKey Then oSMTP.AddTo(msAuthorEmail, "")

                If miNotifyAssignee = 1 And mlAssignedTo <> s.UserKey Then oSMTP.AddTo(msAssignedToEmail, "")
                ' The author is mailed for a close only when the Completed box moved to 1 on this
                ' save and the close flag is set; a move back to 0 uses the update flag.
                If miCompleted = 1 And miCompleted <> miCurrentCompleted Then
                    If miNotifyAuthorOnClose = 1 And mlAuthor <> s.UserKey Then
                        oSMTP.AddTo(msAuthorEmail, "")
                    End If
                End If
                If miCompleted = 0 And miCompleted <> miCurrentCompleted Then
                    If miNotifyAuthorOnUpdate = 1 And mlAuthor <> s.UserKey Then
                        oSMTP.AddTo(msAuthorEmail, "")
                    End If
                End If

                d.RemoveParameters(False)
                d.AddParameter("@FormKey", SqlDbType.Int, mlFormKey)

                Dim dt As DataTable
                dt = d.ExecuteDataTable("sptFormGetSubscriptions")
                Dim dr As DataRow
                For Each dr In dt.Rows
                    oSMTP.AddTo(u.OverrideNull(dr("Email")), "")
                Next

                ' The subject is the form name plus " update"; the sender is the user's email,
                ' with the system address used when that is blank.
                With oSMTP
                    .Subject = msFormName & " update"
                    .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@company.example"))
                    .SendMail("", "", 0)
                End With

            Else
                ' Reached only when the body could not be built, and the record is already saved
                ' by then.
                u.ErrorAdd("There was a problem sending the notifications. Your form was saved, but no notification was sent")
            End If

        End Sub

    End Class
End Namespace
