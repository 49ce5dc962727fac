' Serves the approval-process tab of a project request. It lists the request's approval steps,
' edits one step at a time along with its assigned users, and drives the request through send,
' resend, cancel, copy, print and create-project actions. Page_Load first loads the request header
' and its definition. On a first view it then applies an Up/Down move from the query string or
' loads the chosen step; on a postback it reads the form and dispatches on the pressed command.
' Values flow from the form or the stored step into the protected fields, and on save into
' stored-procedure parameters, after which the step's user list is rewritten. The shared data
' helper d is cleared with RemoveParameters before every call, and the list and toolbar are built
' only after the action so they show its result.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Requests
Partial Class request_approval
  Inherits GALTEVIO.Framework.ReportPage

  Protected msEntity As String
  Protected mlRequestKey As Long
  Protected msEntityName As String
  Protected mlApprovalStepKey As Long

  ''' <summary>
  ''' Set by GetList on every render; when true the step edit form is hidden and the noprompt field
  ''' is emitted.
  ''' </summary>
  Protected mbCompletedProcess As Boolean

  Protected mlClientKey As Long
  Protected msClientID As String
  Protected msRequestID As String
  Protected mlRequestDefKey As Long
  ''' <summary>
  ''' Loaded from the request row. It chooses between Send and Resend/Cancel toolbar actions and,
  ''' when 4, allows Create Project. The send, resend and cancel handlers overwrite it locally so
  ''' the toolbar built later in the same request matches the new status.
  ''' </summary>
  Protected miStatus As Short
  Protected miCancelled As Short
  Protected miRequesterToProjectTeam As Integer
  Protected mlEnteredByKey As Long  'Key of user that entered the request

  ''' <summary>
  ''' Starts empty on each request so that ResendForApproval can tell whether SendForApproval
  ''' already chose "has been submitted"; otherwise it falls back to "has been re-submitted".
  ''' </summary>
  Protected msSubjectSufx As String = ""

  Protected mlCompanyKey As Long
  Protected msSubject As String
  Protected mlDisplayOrder As Long
  Protected miAction As Integer
  Protected msInstructions As String
  Protected miEnableRouting As Short
  Protected miAllApprove As Short
  ''' <summary>
  ''' Day count for the step: 1 after ClearForm or when the field is blank, forced to 0 for Notify
  ''' steps; ValidateForm rejects negative values.
  ''' </summary>
  Protected mlDaysToApprove As Short
  ''' <summary>
  ''' Pipe-delimited lists posted by the page; position i in the keys list pairs with position i in
  ''' the names list when SelectedDD rebuilds the options.
  ''' </summary>
  Protected msSelectedKeys As String
  Protected msSelectedNames As String
  ''' <summary>
  ''' Read only from the posted form, so on a first view it is empty and AvailableDD falls back to
  ''' the employee list.
  ''' </summary>
  Private msPeopleGroup As String

#Region " Web Form Designer Generated Code "

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    ClientVendorAllowed = True
    InitPage("pr_viewrequests|client_prview")

    msEntity = "ProjectRequest"
    msEntityName = "Project Request"

    ' Missing or blank query values become 0, which means "no step chosen" and leaves the page in
    ' add mode.
    mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
    mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0, "")
    ' Points back to this page for the same request without a step key; Cancel, a successful
    ' Delete and the breadcrumb all return here.
    msListingPage = u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey)

    ' GetRequestData must run first because GetRequestDefInfo uses the definition key that it
    ' loads.
    GetRequestData()
    GetRequestDefInfo()

    If IsPostBack = False Then

      'Check for action (escapes from postbak, form reading, etc)
      Select Case u.OverrideBlank(QS("Action"))
        ' Up/Down come from the arrow links built by GetLinks. GetData is not called after a move,
        ' so the page stays in add mode with an empty form.
        Case "Up"
          MoveUp()
          mbAddMode = True
        Case "Down"
          MoveDown()
          mbAddMode = True
        Case Else
          If mlApprovalStepKey > 0 Then
            GetData()
            mbAddMode = False
          Else
            mbAddMode = True
          End If
      End Select

    Else

      ' Restores the step key and add mode from the hidden fields written at the end of the
      ' previous render, and picks up the step values and selected users.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          If mbAddMode = True Then
            Insert()
          Else
            Update()
          End If
          ' Users are rewritten only after a successful save. UpdateSelected uses
          ' mlApprovalStepKey, which Insert has just set to the new step's key, and ClearForm then
          ' readies the form for the next new step.
          If u.ErrorCount = 0 Then
            UpdateSelected()
            ClearForm()
            mbAddMode = True
          End If
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        ' ChangePeople and ChangeType deliberately do nothing: the postback alone re-renders the
        ' dropdowns from the posted group, action and selections.
        Case "ChangePeople"
        Case "ChangeType"
        Case "sendforapproval"
          SendForApproval()
          mbAddMode = True
        Case "resendforapproval"
          ResendForApproval()
          mbAddMode = True
        Case "createproject"
          Response.Redirect(u.BuildLink("../project/addproject.aspx", "ClientID=" & msClientID & "&RequestID=" & msRequestID))
        Case "cancelrequest"
          CancelApproval()
          mbAddMode = True
        Case "Print"
          AddParam("RequestKey", mlRequestKey)
          RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectRequest(), True)
        Case "Copy"
          CopyRequest()
        ' Any other command is treated as an update of the current step and its users.
        Case Else
          Update()
          If u.ErrorCount = 0 Then
            UpdateSelected()
          End If
      End Select
    End If

    ' Show tabs
    With ctlFormTabs
      .Theme = mlTheme
      If s.ClientVendorLogin = True Then
        .CCSection = CCSection.Client
      Else
        .CCSection = CCSection.Project
      End If
      .AddCrumb("Edit Request", msListingPage)
      .AddTab("Request", u.BuildLink("request_detail.aspx", "RequestKey=" & mlRequestKey), 80)
      .AddTab("Specifications", u.BuildLink("request_spec.aspx", "RequestKey=" & mlRequestKey), 100)
      .AddSelectedTab("Approval Process", 100)
      If s.HasCustomization("chargecodes") Then .AddTab("Program Accounts", u.BuildLink("request_chargecodes.aspx", "RequestKey=" & mlRequestKey), 100)
      If miStatus = RequestStatus.Active Then
        .AddAction("Send For Approval", "Submit('sendforapproval');")
      Else
        .AddAction("Resend For Approval", "Submit('resendforapproval');")
        .AddAction("Cancel Request", "Submit('cancelrequest');")
      End If
      ' Create Project appears only for sessions whose logged owner company key is 0, when the
      ' request status is 4 (which ResendForApproval sets on completion) and the user holds the
      ' adminCreateProject right.
      If s.Session("LoggedOwnerCompanyKey") = 0 And miStatus = 4 And s.Right("adminCreateProject") = True Then .AddAction("Create Project", "addProject();")
      .AddAction("Print", "Submit('Print');")
      .AddAction("Copy Request", "Submit('Copy');")
    End With

    ' Built after the action so that the list and mbCompletedProcess reflect moves, saves, sends
    ' and copies made in this request.
    GetList()

    If mbCompletedProcess = False Then
      ctlFormButtons.AddStandardButtons(mbAddMode)
      AddSecondButton()
      ctlFormButtons.StatusMsg = msStatus
      tblEditForm.Visible = True
    Else
      tblEditForm.Visible = False
    End If

    ' These hidden fields carry state into ReadForm on the next postback.
    AddField("RequestKey", mlRequestKey)
    AddField("ApprovalStepKey", mlApprovalStepKey)
    AddField("AddMode", mbAddMode)
    If mbCompletedProcess = True Then AddField("noprompt", 1) 'This is to disable the onscreen popup reminder

  End Sub
  Private Sub GetList()

    Dim oApprovalProcess As New GALTEVIO.Modules.Common.ApprovalProcess
    ' Completion is re-evaluated on each render rather than cached.
    mbCompletedProcess = oApprovalProcess.ProcessComplete(msEntity, mlRequestKey)

    d.RemoveParameters()
    d.AddParameter("@Entity", msEntity)
    d.AddParameter("@EntityKey", mlRequestKey)
    PageList.ScrollingList = False
    PageList.DataSource = d.ExecuteDataView("sptApprovalStepGetListWithUsers")
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()

  End Sub
  Private Sub MoveUp()

    Dim mlReturnValue As Long

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
    d.AddParameter("@Direction", "Up")
    d.ExecNonQuery("sptApprovalStepMove")
    mlReturnValue = d.ReturnValue

    ' The procedure signals -3 for a completed step and -2 for the active step; any other return
    ' value is accepted without a message.
    Select Case mlReturnValue
      Case Is = -3
        u.ErrorAdd("You can not move a completed step")
      Case Is = -2
        u.ErrorAdd("You can not move the current active step")
      Case Else

    End Select

  End Sub
  Private Sub MoveDown()

    Dim mlReturnValue As Long

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
    d.AddParameter("@Direction", "Down")
    d.ExecNonQuery("sptApprovalStepMove")
    mlReturnValue = d.ReturnValue

    ' Same return-code handling as MoveUp; only the direction differs.
    Select Case mlReturnValue
      Case Is = -3
        u.ErrorAdd("You can not move a completed step")
      Case Is = -2
        u.ErrorAdd("You can not move the current active step")
      Case Else

    End Select

  End Sub
  Protected Function GetLinks(ByVal row As System.Data.DataRowView) As String

    Dim sResult As String

    sResult = "&nbsp;"
    ' Edit and move links appear only for steps that are neither completed nor active, matching
    ' the moves the procedure refuses. Other rows get a non-breaking space so the cell is not
    ' empty.
    If row("Completed") = 0 And row("ActiveStep") = 0 Then

      sResult = "<a href=""" & u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey & "&ApprovalStepKey=" & row("ApprovalStepKey")) & """>" & _
                "<img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0""></a>" & vbNewLine

      sResult = sResult & "<a href=""" & u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey & "&ApprovalStepKey=" & row("ApprovalStepKey") & "&Action=Up") & """>" & _
                "<img src=""../images/" & mlTheme & "/up.gif"" border=""0""></a>" & vbNewLine

      sResult = sResult & "<a href=""" & u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey & "&ApprovalStepKey=" & row("ApprovalStepKey") & "&Action=Down") & """>" & _
                "<img src=""../images/" & mlTheme & "/dn.gif"" border=""0""></a>"

    End If
    Return sResult

  End Function
  Private Sub GetRequestData()

    'Retrieve request header data and set relevent form variables
    d.RemoveParameters()
    d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey)
    row = d.ExecuteDataRow("sptRequestGet")
    ' If no row comes back, the fields keep their defaults, so mlRequestDefKey stays 0 and
    ' GetRequestDefInfo reacts to it.
    If d.Populated = True Then
      miStatus = u.OverrideNull(row("Status"), 0)
      miCancelled = u.OverrideNull(row("Cancelled"), 0)
      msClientID = u.OverrideNull(row("CustomerID"))
      msRequestID = u.OverrideNull(row("RequestID"))
      mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
      mlClientKey = u.OverrideNull(row("ClientKey"), 0)
      mlEnteredByKey = u.OverrideNull(row("EnteredByKey"), 0)
    End If

  End Sub
  Private Sub GetRequestDefInfo()

    ' A zero definition key, for example when the request was not found, adds the close script;
    ' the definition lookup still runs afterwards.
    If mlRequestDefKey = 0 Then AddCloseScript()
    d.RemoveParameters()
    d.AddParameter("@RequestDefKey", mlRequestDefKey)
    Dim myRow As DataRow = d.ExecuteDataRow("sptRequestDefGet")

    miRequesterToProjectTeam = u.OverrideNull(myRow("RequesterToProjectTeam"), 0)

  End Sub
  Private Sub ClearForm()

    mlApprovalStepKey = 0
    msSubject = Nothing
    mlDisplayOrder = 0
    ' Defaults for a new step: Approve action, everyone must approve, one day, routing off. The
    ' three option rows are shown again because a Notify step may have hidden them.
    miAction = Common.ApprovalAction.Approve
    msInstructions = Nothing
    miEnableRouting = 0
    miAllApprove = 1
    mlDaysToApprove = 1
    msSelectedKeys = ""
    msSelectedNames = ""
    trDaysToApprove.Visible = True
    trEnableRouting.Visible = True
    trRequireAll.Visible = True

  End Sub
  Private Sub ReadForm()

    GetButton("Save")

    mlApprovalStepKey = u.OverrideBlank(Request.Form("ApprovalStepKey"), 0)
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)

    mlCompanyKey = s.CompanyKey
    msSubject = u.OverrideBlank(Request("Subject"), "")
    mlDisplayOrder = u.OverrideBlank(Request.Form("DisplayOrder"), 0)
    ' This is the posted step-action dropdown (values from ActionDD), not the query-string Action
    ' used for Up/Down moves.
    miAction = u.OverrideBlank(Request.Form("Action"), 0)
    msInstructions = u.OverrideBlank(Request("Instructions"), "")
    miEnableRouting = u.CheckBoxDBVal(Request.Form("EnableRouting"))
    miAllApprove = u.CheckBoxDBVal(Request.Form("AllApprove"))
    msPeopleGroup = u.OverrideBlank(Request("PeopleGroup"), "")
    msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
    msSelectedNames = u.OverrideBlank(Request.Form("SelectedNames"))
    mlDaysToApprove = u.OverrideBlank(Request.Form("DaysToApprove"), 1, "The number of days to approve is not numeric")

    ' For Notify steps the posted routing, require-all and days values are discarded: all
    ' recipients are notified, routing is off and days is 0.
    If miAction = Common.ApprovalAction.Notify Then

      trDaysToApprove.Visible = False
      trEnableRouting.Visible = False
      trRequireAll.Visible = False
      miAllApprove = 1 'On notify they all have to be notified
      miEnableRouting = 0
      mlDaysToApprove = 0

    End If

  End Sub
  Private Function ValidateForm() As Boolean

    u.Required(msSubject, "A Subject is required")
    ' Only negative values fail here, so the 0 forced for Notify steps passes. Any error already
    ' recorded earlier in the request also makes the form invalid.
    If mlDaysToApprove < 0 Then u.ErrorAdd("The number of days to approve is not numeric")

    If u.ErrorCount > 0 Then Return False
    Return True

  End Function
  Private Sub Cancel()

    Response.Redirect(msListingPage)

  End Sub
  Private Sub GetData()

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, mlApprovalStepKey)
    row = d.ExecuteDataRow("sptApprovalStepGet")

    ' Loading a step also overwrites mlRequestKey with the step's EntityKey. A missing row clears
    ' the form and shows the data layer's errors.
    If d.Populated = True Then
      mlApprovalStepKey = u.OverrideNull(row("ApprovalStepKey"), 0)
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
      mlRequestKey = u.OverrideNull(row("EntityKey"), 0)
      msSubject = u.OverrideNull(row("Subject"), "")
      mlDisplayOrder = u.OverrideNull(row("DisplayOrder"), 0)
      miAction = u.OverrideNull(row("Action"), 0)
      msInstructions = u.OverrideNull(row("Instructions"), "")
      miEnableRouting = u.OverrideNull(row("EnableRouting"), 0)
      miAllApprove = u.OverrideNull(row("AllApprove"), 0)
      mlDaysToApprove = u.OverrideNull(row("DaysToApprove"), 1)

      If miAction = Common.ApprovalAction.Notify Then 'Notification

        trDaysToApprove.Visible = False
        trEnableRouting.Visible = False
        trRequireAll.Visible = False

      End If
    Else
      ClearForm()
      msErrors = d.ErrorsHTML
    End If

  End Sub
  Private Sub Update()

    If ValidateForm() = True Then

      d.RemoveParameters()
      d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(mlApprovalStepKey))
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity))
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlRequestKey))
      d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject))
      d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(miAction))
      d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, u.DBValue(msInstructions))
      d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(miEnableRouting))
      d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(miAllApprove))
      d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(mlDaysToApprove))
      d.AddParameter("@Internal", SqlDbType.Int, 16, 0)
      d.AddParameter("@Pause", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, 0)

      d.ExecNonQuery("sptApprovalStepUpdate")
      ' A negative return means failure, but only -1 gets a message. On success the step is
      ' reloaded so the form shows the stored values; this matters on the default-command path,
      ' since Save clears the form afterwards.
      Select Case d.ReturnValue
        Case Is < 0
          If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
        Case Else
          mbAddMode = False
          msStatus = "(Updated)"
          GetData()
      End Select

    End If

  End Sub
  Private Sub Insert()

    If ValidateForm() = True Then

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity))
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlRequestKey))
      d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject))
      d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(miAction))
      d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, u.DBValue(msInstructions))
      d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(miEnableRouting))
      d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(miAllApprove))
      ' Output parameter that returns the key of the new step.
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
      d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(mlDaysToApprove))
      d.AddParameter("@Internal", SqlDbType.Int, 16, 0)
      d.AddParameter("@Pause", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, 0)

      d.ExecNonQuery("sptApprovalStepInsert")

      If d.ErrorCount = 0 Then
        Select Case d.ReturnValue
          Case Is < 0
            If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
            mbAddMode = True
          Case Else
            ' The new key is kept so that UpdateSelected attaches the posted users to the step
            ' that was just created.
            mlApprovalStepKey = d.GetParameterValue("@oIdentity")
            ViewState("ApprovalStepKey") = mlApprovalStepKey
            mbAddMode = False
            msStatus = "(Added)"
            GetData()
        End Select
      End If
    End If

  End Sub
  Private Sub Delete()

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, mlApprovalStepKey)
    d.ExecNonQuery("sptApprovalStepDelete")
    If d.ErrorCount = 0 Then
      Select Case d.ReturnValue
        ' On failure the page stays on the step in edit mode; on success it redirects to the
        ' listing page, which drops the step key.
        Case Is < 0
          If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
          mbAddMode = False
        Case Else
          Response.Redirect(msListingPage)
      End Select
    End If

  End Sub
  Private Sub CopyRequest()

    Dim oPR As New GALTEVIO.Modules.Project.ProjectRequest

    ' The copy call takes the session's company and user keys plus the source RequestKey. It
    ' returns either an "errors" collection whose items carry a "message", or the "key" of the new
    ' request.
    Dim roRequest As New RemoteObjectRequest(s.CompanyKey, s.UserKey)
    roRequest.clearParams()
    roRequest.addParam("RequestKey", mlRequestKey)

    Dim ro As Fluorine.ASObject = oPR.copyRequest(roRequest)

    If ro.ContainsKey("errors") Then
      For Each err As Fluorine.ASObject In ro("errors")
        u.ErrorAdd(err("message"))
      Next
    Else
      ' After a copy the page switches to the new request: its key is stored, the header is
      ' reloaded and the form is cleared, so the tabs and list built later show the copy.
      mlRequestKey = ro("key")
      ViewState("RequestKey") = mlRequestKey
      GetRequestData()
      ClearForm()
      mbAddMode = True

      msStatus = "(Copied)"
    End If
  End Sub
  Protected Function ActionDD() As String

    Dim sRet As String
    ' The option values are the codes that ReadForm compares with ApprovalAction.Notify;
    ' DDSetSelected marks the option that matches miAction.
    sRet = "<option value='2'>Approve</option><option value='3'>Notify</option>"
    Return u.DDSetSelected(sRet, miAction)

  End Function
  Protected Function PeopleGroupDD() As String

    Dim sRet As String
    sRet = "<option value'Employees'>Employees</option><option value='Contacts'>Contacts</option>"
    ' The selected option follows the group posted back in msPeopleGroup.
    Return u.DDSetSelected(sRet, msPeopleGroup)

  End Function
  Private Function GetNames(ByVal lType As Short) As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@Type", lType)
    Dim myView As DataView = d.ExecuteDataView("sptUserGetListByType")
    ' Options show UserName and carry UserKey as their value; AvailableDD passes type 1 for
    ' employees and 2 for contacts.
    Return u.DDBuildDropDown(myView, "UserName", "UserKey")

  End Function
  Protected Function AvailableDD() As String

    ' Anything other than "Contacts", including the empty first view, lists type 1.
    If msPeopleGroup = "Employees" Then
      Return GetNames(1)
    ElseIf msPeopleGroup = "Contacts" Then
      Return GetNames(2)
    Else
      Return GetNames(1)
    End If

  End Function
  Protected Function SelectedDD() As String

    Dim i As Short

    ' On a first view the saved assignees come from the database. On a postback they are rebuilt
    ' from the posted lists so that unsaved picks survive re-renders.
    If IsPostBack = False Then 'Query db

      d.RemoveParameters()
      d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
      Dim myView As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
      Return u.DDBuildDropDown(myView, "UserName", "AssignedUserKey")

    Else

      Dim sSelectedKeys() As String = Split(msSelectedKeys, "|")
      Dim sSelectedNames() As String = Split(msSelectedNames, "|")
      Dim sRet As String = ""

      ' For example, keys "12|15|" and names "A|B|" yield two encoded options; the trailing empty
      ' key is skipped.
      For i = 0 To UBound(sSelectedKeys)
        If sSelectedKeys(i).Length > 0 Then
          sRet = sRet & "<option value='" & Server.HtmlEncode(sSelectedKeys(i)) & "'>"
          sRet = sRet & Server.HtmlEncode(sSelectedNames(i)) & "</option>"
        End If
      Next
      Return sRet

    End If

  End Function
  Private Sub UpdateSelected()

    Dim i As Long
    Dim sSelectedKeys() As String

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
    ' Every assignment for the step is deleted first and then re-added in posted order, so an
    ' empty selection leaves the step with no users.
    d.ExecNonQuery("sptApprovalStepUserDelete")

    'Next ensure that all current selections have indcator items
    Dim sSelectedList As String = u.OverrideBlank(Request.Form("SelectedKeys"))

    If sSelectedList.Trim.Length = 0 Then
      Exit Sub
    Else
      sSelectedKeys = Split(sSelectedList, "|")
      ' Display order is 1-based and follows the list: for "7|9", user 7 gets order 1 and user 9
      ' gets order 2.
      For i = 0 To UBound(sSelectedKeys)
        InsertField(sSelectedKeys(i), i + 1)
      Next
    End If

  End Sub
  Private Sub InsertField(ByVal UserKey As Long, ByVal DisplayOrder As Long)

    d.RemoveParameters()
    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
    d.AddParameter("@AssignedUserKey", UserKey)
    d.AddParameter("@DisplayOrder", DisplayOrder)
    d.ExecNonQuery("sptApprovalStepUserInsert")

  End Sub
  
  Private Sub CancelApproval()

		Dim oApproval As New GALTEVIO.Modules.Common.ApprovalProcess
		' The approval process is cancelled before the messages and display name are set and
		' before current users are notified.
		oApproval.Cancel("ProjectRequest", mlRequestKey)

		oApproval.ApprovalMessage = "This project request has been cancelled and no longer requires your review or approval"
		oApproval.NotifyMessage = "This has been sent to notify you that the following project request has been cancelled"

		'Retrieve request header data and set relevent form variables
		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)
		Dim myRow As DataRow = d.ExecuteDataRow("sptRequestGet")
		Dim sProjDisplayName As String = u.OverrideNull(myRow("RequestID"), "")
		' The display name is RequestID, plus "_" and the subject when a subject exists: "R-100"
		' with subject "Move" gives "R-100_Move", and with a blank subject just "R-100".
		If u.OverrideNull(myRow("Subject"), "") <> "" Then sProjDisplayName = sProjDisplayName & "_" & u.OverrideNull(myRow("Subject"))
		oApproval.ProjDisplayName = sProjDisplayName

		oApproval.SubjectSuffix = "has been cancelled"
		oApproval.SubjectNotifySuffix = "has been cancelled"

		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)
		d.AddParameter("@UserKey", s.UserKey)
		d.AddParameter("@Status", 1)
		d.AddParameter("@Cancelled", 1)
		' Marks the request as cancelled with status 1 before notifying the current users.
		d.ExecNonQuery("sptRequestUpdateStatus")

		oApproval.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

		row = Nothing
		oApproval = Nothing

		' Mirrored locally so the toolbar built later in this request shows the cancelled state
		' without reloading.
		msStatus = "(Request Cancelled)"
		miStatus = 1
		miCancelled = 1

	End Sub
	Private Sub SendForApproval()

		Dim oApproval As New GALTEVIO.Modules.Common.ApprovalProcess

		oApproval.ApprovalMessage = "This project request has been sent to you for your review and approval"
		oApproval.NotifyMessage = "This has been sent to notify you of the following project request"
		' Set before ResendForApproval runs, so its fallback to "has been re-submitted" is skipped
		' and notifications say "has been submitted".
		msSubjectSufx = "has been submitted"
		' Creates the steps from the request definition; ResendForApproval then notifies users and
		' sets the stored status.
		oApproval.SendForApprovalFromDef("ProjectRequest", mlRequestDefKey, "ProjectRequest", mlRequestKey, s.UserKey)

		ResendForApproval()
		oApproval = Nothing

		msStatus = "(Sent for Approval)"
		miStatus = 2

	End Sub
	Private Sub ResendForApproval()

		Dim oCustomFields As New GALTEVIO.Framework.Controls.CustomFields
		Dim myRow As DataRow

		Dim oApproval As New GALTEVIO.Modules.Common.ApprovalProcess
		oCustomFields.Session = s
		oApproval.ApprovalMessage = "This project request has been sent to you for your review and approval"
		oApproval.NotifyMessage = "This has been sent to notify you of the following project request"
		' Keeps a suffix already chosen by SendForApproval.
		If msSubjectSufx = "" Then msSubjectSufx = "has been re-submitted"

		oApproval.ResendForApproval("ProjectRequest", mlRequestKey)

		'Retrieve request header data and set relevent form variables
		d.RemoveParameters()
		d.AddParameter("@RequestKey", mlRequestKey)
		myRow = d.ExecuteDataRow("sptRequestGet")
		Dim sProjDisplayName As String = u.OverrideNull(myRow("RequestID"), "")
		If u.OverrideNull(myRow("Subject"), "") <> "" Then sProjDisplayName = sProjDisplayName & "_" & u.OverrideNull(myRow("Subject"))
		oApproval.ProjDisplayName = sProjDisplayName
		oApproval.SubjectSuffix = msSubjectSufx
		oApproval.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

		Try
			' A current step whose action is Notify needs no response, so the process moves
			' straight to the next step. Any exception is ignored so the status update below still
			' runs.
			If oApproval.CurrentStep("Action") = Common.ApprovalAction.Notify Then oApproval.SetupNextStep(s)
		Catch ex As Exception
		End Try

		Dim oSMTP As New GALTEVIO.Framework.SMTP(s)

		' When the process is complete, status 4 is stored only if the row's NotifyEmail
		' validates; otherwise the stored status is left as it was. An unfinished process stores
		' status 2.
		If oApproval.ProcessComplete("ProjectRequest", mlRequestKey) = True Then
			If u.ValidateEMail(myRow("NotifyEmail"), "") = True Then
				d.RemoveParameters()
				d.AddParameter("@RequestKey", mlRequestKey)
				d.AddParameter("@UserKey", s.UserKey)
				d.AddParameter("@Status", 4)
				d.ExecNonQuery("sptRequestUpdateStatus")
			End If
		Else
			d.RemoveParameters()
			d.AddParameter("@RequestKey", mlRequestKey)
			d.AddParameter("@UserKey", s.UserKey)
			d.AddParameter("@Status", 2)
			d.ExecNonQuery("sptRequestUpdateStatus")
		End If

		myRow = Nothing
		row = Nothing
		oCustomFields = Nothing
		oApproval = Nothing

		' Set locally to 2 in every case so the toolbar offers Resend and Cancel.
		msStatus = "(Sent for Approval)"
		miStatus = 2

	End Sub

End Class
End Namespace
