' Displays, creates and edits one project request, and drives that request through its approval
' workflow. On first load it either clears the form for a new request (no RequestKey) or loads the
' stored request, its request definition and its custom fields. On postback, ReadForm rebuilds the
' state from the posted form and the ownership check runs again. The posted command then picks an
' insert, update, delete, copy, print or approval action, and GetData reloads the stored values
' when no error was recorded. The m-prefixed fields carry one request's values from the read step
' to the write, render and hidden-field steps. GetRequestDefInfo must run before LoadCF because
' LoadCF relies on the definition's field set key.
#Region " Imports statements "

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

#End Region

Namespace Requests
  ''' <summary>
  ''' Page class for one project request. Its fields are filled either by GetData from the stored
  ''' row or by ReadForm from the posted form, and are then consumed by Update, Insert, the tab and
  ''' button setup, and the hidden fields written at the end of Page_Load.
  ''' </summary>
  Public Class request_detail
    Inherits GALTEVIO.Framework.ReportPage

    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected mlClientKey As Long
    Protected mlRequestDefKey As Long
    Protected mlCustomFieldKey As Long
    Protected msRequestID As String
    ''' <summary>
    ''' Status code as GetData reads it. Page_Load offers Send For Approval only for 1, and offers
    ''' Create Project only for 4.
    ''' </summary>
    Protected miStatus As Integer
    ''' <summary>
    ''' Only affects the status text when miStatus is 1, where a value of 1 shows "Cancelled".
    ''' </summary>
    Protected miCancelled As Integer
    Protected msStatusText As String
    Protected mlEnteredByKey As Long
    Protected msRequestedBy As String
    Protected msNotifyEmail As String
    Protected msDateAdded As String
    Protected msDateCompleted As String
    Protected msDateCancelled As String
    Protected msDateSentForApproval As String
    Protected msSubject As String
    Protected msProjectDescription As String
    ''' <summary>
    ''' Holds the client project number as text; Update and Insert send it as a VarChar of up to
    ''' 200.
    ''' </summary>
    Protected mlClientProjectNumber As String
    ''' <summary>
    ''' Kept as a string and converted through u.DBDateValue when it is written.
    ''' </summary>
    Protected mdteDueDate As String
    Protected miRequesterToProjectTeam As Integer
    Protected msCampaignID As String
    Protected mlCampaignKey As Long
    Protected miDisplayCampaign As Integer
    Protected miDisplayClientProjNbr As Integer
    Protected miPrintSpecOnSeparatePages As Integer
    Protected msTemplateProjectNumber As String

    ''' <summary>
    ''' An empty value makes ResendForApproval use "has been re-submitted". SendForApproval sets
    ''' "has been submitted" before it calls ResendForApproval.
    ''' </summary>
    Protected msSubjectSufx As String = ""
    Private mlFieldSetKey As Long
    ''' <summary>
    ''' LoadCF loads this object and UpdateCF (called from ValidateForm) writes to it. GetList
    ''' renders it and then sets it to Nothing, so no later step in the same request may use it.
    ''' </summary>
    Private moCF As New GALTEVIO.Framework.Controls.CustomFields
    Private msPrefix As String
    Private mlNextNum As Long
    Protected msCustomFields As String

    Protected msCreatedBy As String
    Protected msCreatedDate As String
    Protected msUpdatedBy As String
    Protected msUpdatedDate As String

    Private mlUserCompanyKey As Long
    Protected mlParentCompanyKey As Long

    Protected msClientID As String

    Protected msRequestName As String
    ''' <summary>
    ''' One more than the definition's SpecCount; for example, 3 specifications give 4.
    ''' </summary>
    Protected mlStepCount As Long

    ''' <summary>
    ''' Set in GetList from the number of attachment rows returned.
    ''' </summary>
    Protected mlAttachmentCount As Integer = 0

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Round-trips through the RejectReasonName hidden field so a postback keeps the value.
    ''' </summary>
    Protected msRejectReasonName As String = ""
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      UsingCalendar = True
      ClientVendorAllowed = True
      DualModeQS = True
      InitPage("pr_viewrequests|client_prview")

      ' Must be set before LoadCF runs on this request.
      moCF.Session = s

      ' A blank key becomes 0, which selects add mode on the first load.
      mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
      mlRequestDefKey = u.OverrideBlank(QS("RequestDefKey"), 0, "")

      '** Redirect to Platinum Site
      f.platinumRedirect(s.CompanyKey, Response, GALTEVIO.Framework.Functions.redirectEntity.ProjectRequest, mlRequestKey)

      msListingPage = "request.aspx?UseSavedVal=1"

      '**Get User Company      
      If s.Session("LoggedOwnerCompanyKey", 0) = 0 Then
        ' With no owner company in the session, the client ID row is always shown.
        trClientID.Visible = True
      Else
        ' Otherwise the user's company and its parent decide: the row is shown only when a parent
        ' company key above 0 exists. A missing user row hides it.
        Dim row As DataRow = f.GetUserRow(s.UserKey)
        If IsNothing(row) Then
          trClientID.Visible = False
        Else
          mlUserCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
          mlParentCompanyKey = f.GetParentCompanyKey(mlUserCompanyKey, True)
          ' A parent key also makes ReadForm take a posted ClientKey (checked by IsChildClient)
          ' instead of a typed client ID.
          If mlParentCompanyKey > 0 Then
            trClientID.Visible = True
          Else
            trClientID.Visible = False
          End If
        End If
      End If

      ' The rights depend on the login type. mbSave gates Update on Save and the Save/Cancel
      ' buttons, while mbSaveDelete gates Delete and its button.
      Dim mbSaveDelete As Boolean
      Dim mbSave As Boolean
      If s.ClientVendorLogin Then
        mbSaveDelete = s.Right("client_prdelete")
        mbSave = s.Right("client_predit")
      Else
        mbSaveDelete = s.Right("pr_deleterequests")
        mbSave = s.Right("pr_editrequests")
      End If

      If Not IsPostBack Then
        ' A zero key on first load starts a blank request in add mode.
        If mlRequestKey = 0 Then
          ClearForm()
          mbAddMode = True
        Else
          ' The ownership check runs before any attachment is touched or data is shown.
          CheckRequestCompany()

          'Delete Attachment
          Dim mlAttachmentKey As Long = u.OverrideBlank(QS("AttachmentKey"), 0, "")
          ' DeleteLink builds links back to this page carrying AttachmentKey, so clicking a delete
          ' icon removes the attachment here before GetData reloads the request.
          If u.OverrideBlank(QS("AttachmentKey")).Length > 0 Then
            f.DeleteAttachment(mlAttachmentKey, s.CompanyKey, s.UserKey)
          End If

          'Get
          GetData()
          ' Must precede LoadCF, which reads mlFieldSetKey set here.
          GetRequestDefInfo()
          LoadCF()
          mbAddMode = False
        End If
      Else
        ' ReadForm restores the key and add mode from the hidden fields, so the company check
        ' below uses the posted key.
        ReadForm()
        CheckRequestCompany()
        GetRequestDefInfo()
        LoadCF()
        ' A Save in add mode inserts without checking mbSave; an existing request is updated only
        ' with the edit right.
        Select Case msCommandButton
          Case "Save"
            If mbAddMode Then
              Insert()
            ElseIf mbSave Then
              Update()
            End If
          Case "Cancel"
            Cancel()
          Case "Delete"
            If mbSaveDelete Then
              Delete()
            End If
          Case "New"
            Response.Redirect("add_request.aspx")
          ' The request is saved first, and the approval step runs only if that save recorded no
          ' error.
          Case "sendforapproval"
            Update()
            If u.ErrorCount = 0 Then
              SendForApproval()
            End If
          Case "resendforapproval"
            Update()
            If u.ErrorCount = 0 Then
              ResendForApproval()
            End If
          Case "cancelrequest"
            CancelApproval()
          ' No server action; the page simply redisplays after the GetData reload below.
          Case "AddAttachment"
          ' Saves before printing, so the report is run with the request's current stored values.
          Case "Print"
            Update()

            AddParam("RequestKey", mlRequestKey)
            RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectRequest, True)
          ' Saves, then copies; on success mlRequestKey points at the new copy, so the reload
          ' below shows the copy.
          Case "Copy"
            Update()
            CopyRequest()
        End Select
      End If

      ' Skipped when errors exist, so the posted values stay on the form for correction instead of
      ' being replaced by stored ones.
      If u.ErrorCount = 0 Then
        GetData()
      End If

      '** Set Tabs
      With ctlFormTabs
        ' Client/vendor logins get the client section; all other logins get the project section.
        .Theme = mlTheme
        If s.ClientVendorLogin Then
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
        Else
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Project
        End If

        .AddSelectedTab("Request")
        .AddTab("Specifications", u.BuildLink("request_spec.aspx", "RequestKey=" & mlRequestKey))
        ' The approval tab needs its own right, independent of the edit rights above.
        If s.Right("pr_editapproval") = True Then
          .AddTab("Approval Process", u.BuildLink("request_approval.aspx", "RequestKey=" & mlRequestKey))
        End If

        If s.HasCustomization("chargecodes") Then
          .AddTab("Program Accounts", u.BuildLink("request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
        End If
        '** Set Actions
        If miStatus = 1 Then
          ' Status 1 (including a cancelled request) offers a first send. Every other value,
          ' including 0 in add mode, offers resend and cancel.
          .AddAction("Send For Approval", "Submit('sendforapproval');")
        Else
          .AddAction("Resend For Approval", "Submit('resendforapproval');")
          .AddAction("Cancel Request", "Submit('cancelrequest');")
        End If
        ' Project creation is offered only for an approved request (status 4), and only when the
        ' client row is visible and the user holds adminCreateProject.
        If trClientID.Visible = True And miStatus = 4 And s.Right("adminCreateProject") Then
          .AddAction("Create Project", "addProject();")
        End If
        .AddAction("Print", "Submit('Print');")
        .AddAction("Add Attachment", "AddAttachment();")
        .AddAction("Copy Request", "Submit('Copy');")

        .AddCrumb("Edit Request")
      End With

      '** Set Buttons
      With ctlFormButtons
        If mbSave Then
          .AddButton("Save")
          .AddButton("Cancel")
        End If
        If s.Right("pr_addrequests") Or s.Right("client_pradd") Then
          .AddButton("New")
        End If
        If mbSaveDelete Then
          ' The browser asks for confirmation before posting Delete.
          .AddButton("Delete", "return confirm('Are you sure you want to delete this project request?');")
        End If
        .StatusMsg = msStatus
      End With

      '** Set Focus
      If mbAddMode Then
        ' Focus starts on the first field the user must fill: RequestedBy when a parent company
        ' applies, otherwise ClientID when it is shown.
        If mlParentCompanyKey > 0 Then
          SetFocus("RequestedBy")
        Else
          If trClientID.Visible = True Then
            SetFocus("ClientID")
          Else
            SetFocus("RequestedBy")
          End If
        End If
      Else
        SetFocus("RequestedBy")
      End If

      AddSecondButton()

      ' Runs after GetData so it lists projects and attachments for the final key. It releases
      ' moCF, so it must be the last custom field use.
      GetList()

      '** Add hidden fields
      If trClientID.Visible = False Then
        ' Written only when the client row is hidden.
        AddField("ClientKey", mlClientKey)
      End If
      ' These hidden fields are what ReadForm reads back on the next postback to restore the keys
      ' and add mode.
      AddField("AddMode", mbAddMode)
      AddField("RequestDefKey", mlRequestDefKey)
      AddField("RequestKey", mlRequestKey)
      AddField("CustomFieldKey", mlCustomFieldKey)
      AddField("FieldSetKey", mlFieldSetKey)
      AddField("RequestID", msRequestID)
      AddField("RejectReasonName", msRejectReasonName)
      AddField("DisplayClientProjNbr", miDisplayClientProjNbr)

      If Not mbSave Then
        ' Added only for users without the save right.
        AddField("noprompt", 1)
      End If


    End Sub

#Region " Data Functions "

    ''' <summary>
    ''' Sets defaults for a new request. The client key comes from the owner company in the session
    ''' when the client row is hidden, and the requester name and email come from the logged-in
    ''' user.
    ''' </summary>
    Private Sub ClearForm()
      mlRequestKey = 0
      mlCompanyKey = 0
      If trClientID.Visible = True Then
        msClientID = ""
      Else
        mlClientKey = s.Session("LoggedOwnerCompanyKey", 0)
      End If
      ' Taken from the query string, then used right away to load the definition and its custom
      ' field set.
      mlRequestDefKey = u.OverrideBlank(Request.QueryString("RequestDefKey"), 0, "")
      GetRequestDefInfo()
      LoadCF()
      mlCustomFieldKey = 0
      msRequestID = Nothing
      miStatus = 0
      miCancelled = 0
      mlEnteredByKey = s.UserKey
      ' For example, first name "Sam" and last name "Lee" give "Sam Lee".
      msRequestedBy = s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName")
      msNotifyEmail = s.Session("LoggedEmail")

      msDateCompleted = ""
      msSubject = Nothing
      msProjectDescription = Nothing
      mlClientProjectNumber = Nothing
      mdteDueDate = ""
      msRejectReasonName = ""

    End Sub

    ''' <summary>
    ''' Rebuilds the page state from the posted form. GetButton runs first, before Page_Load
    ''' examines msCommandButton.
    ''' </summary>
    Private Sub ReadForm()

      GetButton("Save", "CommandButton")

      mlRequestKey = u.OverrideBlank(Request.Form("RequestKey"), 0, "")
      mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
      ' The company key comes from the session, never from the form.
      mlCompanyKey = s.CompanyKey
      If trClientID.Visible Then
        ' The client key has three sources: a posted key limited to the parent's companies, a
        ' typed client ID, or the session's ClientVendorKey when the row is hidden.
        If mlParentCompanyKey > 0 Then
          mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0, "")
          ' A key outside the parent's company list becomes 0, and ValidateForm then reports it as
          ' invalid.
          If Not IsChildClient(mlClientKey) Then mlClientKey = 0
        Else
          msClientID = u.OverrideBlank(Request.Form("ClientID"))
          ' An unknown ID yields a key that ValidateForm rejects when it is 0.
          mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
        End If
      Else
        mlClientKey = s.Session("ClientVendorKey", 0)
      End If
      mlRequestDefKey = u.OverrideBlank(Request.Form("RequestDefKey"), 0, "")
      mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
      miStatus = u.OverrideBlank(Request.Form("Status"), 0, "")
      mlEnteredByKey = s.UserKey

      ' Request("...") also searches the query string, cookies and server variables, not only the
      ' posted form.
      msRequestedBy = u.OverrideBlank(Request("RequestedBy"), "")
      msNotifyEmail = u.OverrideBlank(Request("NotifyEmail"), "")
      ' The date fields pass through ToSystemDate with their own error messages.
      msDateCompleted = u.ToSystemDate(Request.Form("DateCompleted"), "The date completed is not a valid date", -1)

      msRequestID = u.OverrideBlank(Request.Form("RequestID"))
      msSubject = u.OverrideBlank(Request("Subject"), "")
      mlClientProjectNumber = u.OverrideBlank(Request("ClientProjectNumber"), "")
      msProjectDescription = u.OverrideBlank(Request("ProjectDescription"), "")
      mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "The due date is not a valid date", -1)

      msCampaignID = u.OverrideBlank(Request.Form("CampaignID"), "")
      msRejectReasonName = u.OverrideBlank(Request.Form("RejectReasonName"), "")

    End Sub

    ''' <summary>
    ''' Returns True only when u.ErrorCount is 0 after every check below, including the custom field
    ''' update.
    ''' </summary>
    Private Function ValidateForm() As Boolean

      ' The client ID is required only when it is typed, meaning the row is shown and there is no
      ' parent company.
      If trClientID.Visible = True And mlParentCompanyKey = 0 Then
        u.Required(msClientID, "A " & s.LangS("Client") & " ID is required")
      End If
      u.Required(msRequestedBy, "The name of the person requesting the project is required")


      ' The email format is checked only when Required returns True, which avoids a second message
      ' for a blank field.
      If u.Required(msNotifyEmail, "An approval notification email address is required") Then
        u.ValidateEMail(msNotifyEmail, "The notification email is not a valid email address")
      End If

      If msDateCompleted.Length > 0 Then u.ValidateDate(msDateCompleted, "The date completed is not a valid date")

      ' Applies however the client key was obtained in ReadForm.
      If mlClientKey = 0 Then
        u.ErrorAdd("The " & s.LangS("Client") & " ID entered is not a valid ID")
      End If

      ' Runs even when an earlier check failed. On success it updates mlCustomFieldKey before
      ' Update or Insert writes the request.
      UpdateCF()

      If u.ErrorCount > 0 Then
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Discards the posted edits by reloading the stored request.
    ''' </summary>
    Private Sub Cancel()
      GetData()
    End Sub

    ''' <summary>
    ''' Ends the response when the request belongs to another company. A zero key (add mode) or a
    ''' missing row passes through without action.
    ''' </summary>
    Private Sub CheckRequestCompany()
      If mlRequestKey = 0 Then Exit Sub

      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey, 0, 0)
      Dim drowCheck As DataRow = d.ExecuteDataRow("sptRequestGet")

      If d.Populated AndAlso Not drowCheck Is Nothing Then
        If drowCheck("CompanyKey") <> s.CompanyKey Then
          '** Illegal access !!
          AddCloseScript()
          Response.End()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Loads the stored request into the fields and derives msStatusText.
    ''' </summary>
    Private Sub GetData()

      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey, 0, 0)
      row = d.ExecuteDataRow("sptRequestGet")

      If d.Populated Then
        ' Repeats the company check on every load path.
        If row("CompanyKey") <> s.CompanyKey Then
          '** Illegal access !!
          AddCloseScript()
          Response.End()
        End If
        mlRequestKey = u.OverrideNull(row("RequestKey"), 0)
        mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
        mlClientKey = u.OverrideNull(row("ClientKey"), 0)
        msClientID = u.OverrideNull(row("CustomerID"))
        mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
        mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)

        msRequestID = u.OverrideNull(row("RequestID"), "")
        miStatus = CInt(u.OverrideNull(row("Status"), 0))
        miCancelled = CInt(u.OverrideNull(row("Cancelled"), 0))
        mlEnteredByKey = u.OverrideNull(row("EnteredByKey"), 0)
        msRequestedBy = u.OverrideNull(row("RequestedBy"), "")
        msNotifyEmail = u.OverrideNull(row("NotifyEmail"), "")
        msDateCompleted = u.OverrideNull(row("DateCompleted"), "")
        msDateAdded = u.OverrideNull(row("DateAdded"), "")
        msSubject = u.OverrideNull(row("Subject"), "")
        mlClientProjectNumber = u.OverrideNull(row("ClientProjectNumber"), "")
        msProjectDescription = u.OverrideNull(row("ProjectDescription"), "")
        mdteDueDate = u.OverrideNull(row("DueDate"), "")

        msCampaignID = u.OverrideNull(row("CampaignID"), "")
        mlCampaignKey = u.OverrideNull(row("CampaignKey"), 0)

        miDisplayClientProjNbr = CInt(u.OverrideNull(row("DisplayClientProjNbr"), 0))

        msDateCancelled = u.OverrideNull(row("DateCancelled"), "")
        msDateSentForApproval = u.OverrideNull(row("DateSentForApproval"), "")

        msCreatedBy = u.OverrideNull(row("CreatedBy"), "")
        msCreatedDate = u.OverrideNull(row("DateAdded"), "")
        msUpdatedBy = u.OverrideNull(row("UpdatedBy"), "")
        msUpdatedDate = u.OverrideNull(row("DateUpdated"), "")

        msRejectReasonName = u.OverrideNull(row("RejectReasonName"), "")

        ' For example, status 1 with Cancelled 1 gives "Cancelled", and status 4 gives "Approved".
        ' A status outside 1 to 4 leaves msStatusText as it was.
        Select Case miStatus
          Case 1 'Incomplete
            Select Case miCancelled
              Case 0
                msStatusText = "Not Sent for Approval"
              Case 1
                msStatusText = "Cancelled"
            End Select
          Case 2 'Pending
            msStatusText = "Sent for Approval"
          Case 3 'Rejected
            msStatusText = "Rejected"
          Case 4 'Approved
            msStatusText = "Approved"
        End Select

        '*** Check if Completed
        If msDateCompleted.Length > 0 Then
          msStatusText = "Completed"
        End If

      Else
        ' No row for this key adds the close script.
        AddCloseScript()
      End If

    End Sub

    ''' <summary>
    ''' Validates and then saves the editable fields. A negative return stops without a reload, with
    ''' a message only for -1; success clears add mode and reloads.
    ''' </summary>
    Private Sub Update()
      If ValidateForm() Then
        d.RemoveParameters(False)
        d.AddParameter("@RequestKey", SqlDbType.Int, 16, u.DBValue(mlRequestKey), 0, 0)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
        d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey), 0, 0)

        d.AddParameter("@RequestedBy", SqlDbType.VarChar, 150, u.DBValue(msRequestedBy), 0, 0)
        d.AddParameter("@NotifyEmail", SqlDbType.VarChar, 100, u.DBValue(msNotifyEmail), 0, 0)
        d.AddParameter("@DateCompleted", SqlDbType.SmallDateTime, 16, u.DBValue(msDateCompleted), 0, 0)

        d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject), 0, 0)
        d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, u.DBValue(mlClientProjectNumber), 0, 0)
        ' The blank-checked due date is converted by DBDateValue before being sent.
        d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(mdteDueDate), False), 0, 0)

        d.AddParameter("@ProjectDescription", SqlDbType.Text, 2147483647, u.DBValue(msProjectDescription), 0, 0)
        d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, u.DBValue(msCampaignID), 0, 0)

        d.ExecNonQuery("sptRequestUpdate")

        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            u.ErrorAdd("This value could not be updated")
          End If
          Exit Sub
        End If
        mbAddMode = False
        msStatus = "(Updated)"

        '** Get the data
        GetData()

      End If
    End Sub

    ''' <summary>
    ''' Unlike Update, this also sends the definition, custom field set, prefix and next number,
    ''' which only apply when a request is created.
    ''' </summary>
    Private Sub Insert()

      If ValidateForm() Then
        ' mlNextNum is re-read from the definition on every postback before this step, so the
        ' increment applies to the current stored value.
        mlNextNum += 1

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
        d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey), 0, 0)
        d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(mlRequestDefKey), 0, 0)
        d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
        d.AddParameter("@Prefix", SqlDbType.VarChar, 50, msPrefix, 0, 0)
        d.AddParameter("@NextNumber", SqlDbType.Int, 16, mlNextNum, 0, 0)
        d.AddParameter("@EnteredByKey", SqlDbType.Int, 16, u.DBValue(mlEnteredByKey), 0, 0)

        d.AddParameter("@RequestedBy", SqlDbType.VarChar, 150, u.DBValue(msRequestedBy), 0, 0)
        d.AddParameter("@NotifyEmail", SqlDbType.VarChar, 100, u.DBValue(msNotifyEmail), 0, 0)
        ' Uses the server's short date string for today.
        d.AddParameter("@DateAdded", SqlDbType.SmallDateTime, 16, Now.ToShortDateString, 0, 0)

        d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject), 0, 0)
        d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, u.DBValue(mlClientProjectNumber), 0, 0)
        d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(mdteDueDate), False), 0, 0)

        d.AddParameter("@ProjectDescription", SqlDbType.Text, 2147483647, u.DBValue(msProjectDescription), 0, 0)
        d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, u.DBValue(msCampaignID), 0, 0)

        ' Receives the new request's key.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

        d.ExecNonQuery("sptRequestInsert")

        ' A d error skips everything, including resetting add mode.
        If d.ErrorCount = 0 Then
          If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
              u.ErrorAdd("This value could not be added")
            End If
            mbAddMode = True
          Else
            mlRequestKey = d.GetParameterValue("@oIdentity")
            ' Also kept in ViewState along with the hidden RequestKey field.
            ViewState("RequestKey") = mlRequestKey
            mbAddMode = False
            msStatus = "(Added)"

            '** Get the data
            GetData()

          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' The row is read before deletion so its RequestID is still available for the log entry.
    ''' </summary>
    Private Sub Delete()

      row = f.GetProjectRequestRow(mlRequestKey)

      If u.ErrorCount = 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey, 0, 0)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)

        d.ExecNonQuery("sptRequestDelete")

        If d.ErrorCount = 0 Then
          If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
              u.ErrorAdd("This value could not be deleted")
            End If
            mbAddMode = False
          Else
            '*** Delete in Approval Process
            Dim moApproval As New GALTEVIO.Modules.Common.ApprovalProcess
            ' Approval records and attachments are removed only after the request delete returns a
            ' non-negative value.
            moApproval.Delete("ProjectRequest", mlRequestKey)
            moApproval = Nothing

            '** Delete all attachments for this request.
            f.DeleteAttachments("ProjectRequest", mlRequestKey, s.CompanyKey, s.UserKey)

            ' The log entry records the deletion, and the page then closes.
            f.LogEvent(s.CompanyKey, s.UserKey, "Project Request", mlRequestKey, "Project Request Deleted", 0, "This project request was deleted.", row("RequestID"), "", 0)
            AddCloseScript()
          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' A zero key adds the close script, but the lookup below still runs. A missing row leaves the
    ''' definition fields unchanged.
    ''' </summary>
    Private Sub GetRequestDefInfo()
      If mlRequestDefKey = 0 Then
        AddCloseScript()
      End If

      d.RemoveParameters(False)
      d.AddParameter("@RequestDefKey", mlRequestDefKey, 0, 0)
      Dim drowDef As DataRow = d.ExecuteDataRow("sptRequestDefGet")
      If Not drowDef Is Nothing Then
        msRequestName = u.OverrideNull(drowDef("RequestName"))
        ' One is added to SpecCount.
        mlStepCount = u.OverrideNull(drowDef("SpecCount"), 0) + 1
        mlFieldSetKey = u.OverrideNull(drowDef("FieldSetKey"), 0)
        msPrefix = u.OverrideNull(drowDef("RequestPrefix"))
        mlNextNum = u.OverrideNull(drowDef("NextRequestNum"), 0)
        miRequesterToProjectTeam = CInt(u.OverrideNull(drowDef("RequesterToProjectTeam"), 0))
        miDisplayCampaign = CInt(u.OverrideNull(drowDef("DisplayCampaign"), 0))
        miPrintSpecOnSeparatePages = CInt(u.OverrideNull(drowDef("PrintSpecOnSeparatePages"), 0))
        msTemplateProjectNumber = u.OverrideNull(drowDef("TemplateProjectNumber"), "")
      End If
    End Sub

    ''' <summary>
    ''' Binds the linked projects and the attachments, then renders the custom fields into
    ''' msCustomFields. Each list's row is visible only when d.Populated is true.
    ''' </summary>
    Private Sub GetList()

      '** Get Project List
      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
      PageList3.DataSource = d.ExecuteDataView("sptRequestGetProjectList")
      PageList3.s = s
      PageList3.Theme = mlTheme
      PageList3.DataBind()
      trProjects.Visible = d.Populated

      '** Get the attachments
      d.RemoveParameters(False)
      d.AddParameter("@AssociatedEntity", "ProjectRequest", 0, 0)
      d.AddParameter("@EntityKey", mlRequestKey, 0, 0)
      Dim view As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")

      ' Counts the attachment rows returned for this request.
      mlAttachmentCount = view.Count

      Attachments.Theme = mlTheme
      Attachments.DataSource = view
      Attachments.DataBind()
      Attachments.Visible = d.Populated
      trAttachments.Visible = d.Populated

      '** Custom Fields
      msCustomFields = moCF.RenderForInput(False)
      ' Released here, so it must not be used again later in the same request.
      moCF = Nothing


    End Sub

    ''' <summary>
    ''' Builds a delete-icon link back to this page. For example, request 12 and attachment 7 pass
    ''' "RequestKey=12&amp;AttachmentKey=7" to BuildLink, and Page_Load then deletes the attachment
    ''' on that load.
    ''' </summary>
    Protected Function DeleteLink(ByVal row As DataRowView) As String
      Dim msLink As String
      msLink = u.BuildLink("<a href=""request_detail.aspx", "RequestKey=" & mlRequestKey & "&AttachmentKey=" & row("AttachmentKey"), False) & """>"
      msLink &= "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0></a>"
      Return msLink
    End Function

    ''' <summary>
    ''' Copies the request through ProjectRequest.copyRequest. The result is read as a Hashtable: an
    ''' "errors" entry adds each message, otherwise "key" becomes the new current request.
    ''' </summary>
    Private Sub CopyRequest()
      Dim req As New GALTEVIO.Modules.Project.ProjectRequest()
      Dim robj As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
      robj.clearParams()
      robj.addParam("RequestKey", mlRequestKey)
      Dim o As com.TheSilentGroup.Fluorine.ASObject = CType(req.copyRequest(robj), com.TheSilentGroup.Fluorine.ASObject)
      If CType(o, Hashtable).ContainsKey("errors") Then
        For Each err As com.TheSilentGroup.Fluorine.ASObject In CType(o, Hashtable)("errors")
          u.ErrorAdd(err("message"))
        Next
      Else
        mlRequestKey = CType(o, Hashtable)("key")
        ViewState("RequestKey") = mlRequestKey
        mbAddMode = False
        GetData()
        msStatus = "(Copied)"
      End If
    End Sub


    ''' <summary>
    ''' Drop-down of the parent company and its children, with the current client key preselected.
    ''' </summary>
    Protected Function CompanyDD() As String
      d.RemoveParameters(False)
      d.AddParameter("@ParentCompanyKey", mlParentCompanyKey, 0, 0)
      Return (u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptCompanyGetChildrenIncludeParent"), "CompanyName", "CompanyKey", True), CStr(mlClientKey)))
    End Function

    ''' <summary>
    ''' Uses the same procedure as CompanyDD, so only keys offered in that list are accepted. It
    ''' stops at the first match.
    ''' </summary>
    Private Function IsChildClient(ByVal lClientKey As Long) As Boolean
      d.RemoveParameters(False)
      d.AddParameter("@ParentCompanyKey", mlParentCompanyKey, 0, 0)
      Dim view As DataView = d.ExecuteDataView("sptCompanyGetChildrenIncludeParent")
      For Each drv As DataRowView In view
        If CLng(u.OverrideNull(drv("CompanyKey"), 0)) = lClientKey Then Return True
      Next
      Return False
    End Function

#Region " Custom Fields "

    ''' <summary>
    ''' Uses the request's own field set when mlCustomFieldKey is above 0, otherwise the
    ''' definition's FieldSetKey. Loads nothing when both are 0.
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

    ''' <summary>
    ''' On success, takes the field set key from moCF so that Insert stores it. On failure, adds
    ''' moCF's error string to the page errors.
    ''' </summary>
    Private Sub UpdateCF()
      If moCF.UpdateFromForm(False, True) Then
        mlCustomFieldKey = moCF.ObjectFieldSetKey
      Else
        AppendError(moCF.ErrorString)
      End If

    End Sub

#End Region

#End Region

#Region " Workflow Functions "

    ''' <summary>
    ''' Cancels the approval, sets status 1 with Cancelled 1, and notifies the current users. The
    ''' display name joins RequestID and Subject; for example, "R10" and "Banner" give "R10_Banner".
    ''' </summary>
    Private Sub CancelApproval()
      Dim moApproval As New GALTEVIO.Modules.Common.ApprovalProcess

      moApproval.Cancel("ProjectRequest", mlRequestKey)
      moApproval.ApprovalMessage = "This project request has been cancelled and no longer requires your review or approval"
      moApproval.NotifyMessage = "This has been sent to notify you that the following project request has been cancelled"

      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
      Dim drowRequest As DataRow = d.ExecuteDataRow("sptRequestGet")
      Dim msProjDisplayName As String = u.OverrideNull(drowRequest("RequestID"), "")
      If u.OverrideNull(drowRequest("Subject"), "") <> "" Then
        msProjDisplayName &= "_" & u.OverrideNull(drowRequest("Subject"))
      End If
      moApproval.ProjDisplayName = msProjDisplayName

      moApproval.SubjectSuffix = "has been cancelled"
      moApproval.SubjectNotifySuffix = "has been cancelled"

      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
      d.AddParameter("@UserKey", s.UserKey, 0, 0)
      ' Status 1 together with Cancelled 1 is the pair GetData shows as "Cancelled".
      d.AddParameter("@Status", 1, 0, 0)
      d.AddParameter("@Cancelled", 1, 0, 0)
      d.ExecNonQuery("sptRequestUpdateStatus")

      '*** Notify Current Users that the request has been cancelled
      moApproval.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

      row = Nothing
      moApproval = Nothing

      msStatus = "(Request Cancelled)"
      miStatus = 1
      miCancelled = 1
    End Sub


    ''' <summary>
    ''' Sets up the approval steps from the request definition, then reuses ResendForApproval to
    ''' notify the users and set the status.
    ''' </summary>
    Private Sub SendForApproval()
      Dim moApproval As New GALTEVIO.Modules.Common.ApprovalProcess

      moApproval.ApprovalMessage = "This project request has been sent to you for your review and approval"
      moApproval.NotifyMessage = "This has been sent to notify you of the following project request"

      msSubjectSufx = "has been submitted"

      moApproval.SendForApprovalFromDef("ProjectRequest", mlRequestDefKey, "ProjectRequest", mlRequestKey, s.UserKey)

      ResendForApproval()

      moApproval = Nothing

      msStatus = "(Sent for Approval)"
      miStatus = 2

    End Sub

    ''' <summary>
    ''' Notifies the users of the current step and then sets the status. Status becomes 4 when the
    ''' process is complete and the stored NotifyEmail validates, otherwise 2. Nothing changes when
    ''' there is no current step.
    ''' </summary>
    Private Sub ResendForApproval()

      Dim moCF As New GALTEVIO.Framework.Controls.CustomFields()
      Dim drow As DataRow
      Dim moApproval As New GALTEVIO.Modules.Common.ApprovalProcess

      moCF.Session = s

      moApproval.ApprovalMessage = "This project request has been sent to you for your review and approval"
      moApproval.NotifyMessage = "This has been sent to notify you of the following project request"

      ' Keeps the suffix already set by SendForApproval.
      If msSubjectSufx = "" Then
        msSubjectSufx = "has been re-submitted"
      End If

      moApproval.ResendForApproval("ProjectRequest", mlRequestKey)

      d.RemoveParameters(False)
      d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
      drow = d.ExecuteDataRow("sptRequestGet")
      Dim msProjDisplayName As String = u.OverrideNull(drow("RequestID"), "")
      If u.OverrideNull(drow("Subject"), "") <> "" Then
        msProjDisplayName &= "_" & u.OverrideNull(drow("Subject"))
      End If
      moApproval.ProjDisplayName = msProjDisplayName
      moApproval.SubjectSuffix = msSubjectSufx
      moApproval.NotifyCurrentUsers("ProjectRequest", mlRequestKey, s)

      '*** Check if there was no one to send this to
      If Not IsNothing(moApproval.CurrentStep) Then
        ' When the current step's Action is 3, SetupNextStep runs before completion is checked.
        If moApproval.CurrentStep("Action") = 3 Then
          moApproval.SetupNextStep(s)
        End If

        Dim moSMTP As New SMTP(s, Nothing)

        ' In the completed case, an invalid NotifyEmail means no status update is made at all.
        If moApproval.ProcessComplete("ProjectRequest", mlRequestKey) Then
          If u.ValidateEMail(drow("NotifyEmail"), "") Then
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            d.AddParameter("@Status", 4, 0, 0)
            d.ExecNonQuery("sptRequestUpdateStatus")

          End If
        Else
          d.RemoveParameters(False)
          d.AddParameter("@RequestKey", mlRequestKey, 0, 0)
          d.AddParameter("@UserKey", s.UserKey, 0, 0)
          d.AddParameter("@Status", 2, 0, 0)
          d.ExecNonQuery("sptRequestUpdateStatus")
        End If
        drow = Nothing
        row = Nothing
        moCF = Nothing
        moApproval = Nothing

        msStatus = "(Sent for Approval)"
        miStatus = 2

      End If
    End Sub


#End Region

  End Class
End Namespace
