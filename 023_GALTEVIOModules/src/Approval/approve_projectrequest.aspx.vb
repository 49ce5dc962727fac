' Lets the assigned approver approve or reject a project request from a pop-up window, or jump to
' editing or printing it. On first load the page either redirects to the lab request page or loads
' the request, the current approval step and the spec sheets. On postback it reloads the step,
' reads the comments and reject reason, and acts on the pressed command. Update records the
' decision through ApprovalProcess, emails the notify address, and sets the request status to 4
' once the whole process is complete, or to 3 on rejection. GetApprovalData must run before
' Update, because it fills the step key that Update hands to Approve.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.mail
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Common

Namespace Approval

Partial Public Class approve_projectrequest
  Inherits GALTEVIO.Framework.ReportPage

  '/***************************************************************************
  ' Declaration Section 
  '***************************************************************************/

  Protected mlRequestKey As Long
  Protected mlCompanyKey As Long
  Protected mlClientKey As Long
  Protected mlRequestDefKey As Long
  Protected mlCustomFieldKey As Long
  Protected msRequestID As String
  Protected miStatus As Integer
  Protected miCancelled As Integer
  Protected mlEnteredByKey As Long
  Protected msRequestedBy As String
  Protected msNotifyEmail As String
  Protected msClient As String
  Protected msStatusName As String
  Protected msRequestName As String
  Protected msSubject As String
  Protected msProjectDescription As String
  Protected mlClientProjectNumber As String 'Optional
  Protected mdtePRDueDate As String
  Protected miDisplayProjectFields As Integer
  Protected miDisplayClientProjNbr As Integer
  ''' <summary>
  ''' Taken from the signed-in user's row in the current step by GetApprovalData.
  ''' </summary>
  Protected mlApprovalStepUserKey As Long
  ''' <summary>
  ''' Step key that Update passes to ApprovalProcess.Approve, so it must be filled before Update
  ''' runs.
  ''' </summary>
  Protected mlApprovalStepKey As Long
  Protected mlAssignedUserKey As Long
  Protected mlDisplayOrder As Long
  Protected mdteDateActivated As String
  Protected mdteDueDate As String
  Protected mdteDateCompleted As String
  ''' <summary>
  ''' Set from the pressed button and read by both ValidateForm and Update.
  ''' </summary>
  Protected miAction As Integer
  Protected msComments As String = ""
  Protected msLastComments As String = ""
  Protected miActiveUser As Integer
  Protected miCompletedUser As Integer
  ''' <summary>
  ''' Current step row from ApprovalProcess; here it is only read for debug logging.
  ''' </summary>
  Private rStep As DataRow
  ''' <summary>
  ''' Request row re-read inside Update, independent of the row loaded by GetData.
  ''' </summary>
  Private rRequest As DataRow

  ''' <summary>
  ''' One renderer shared by GetHeaderCF and GetCF; each call overwrites its field set key and
  ''' reloads it.
  ''' </summary>
  Private moCF As New GALTEVIO.Framework.Controls.CustomFields
  ''' <summary>
  ''' Comes from the company preference; when true, a rejection needs a reason.
  ''' </summary>
  Protected mbShowRejectReason As Boolean = False
  Protected mlRequestRejectReasonKey As Long = 0

  '/***************************************************************************
  ' PAGE LOAD
  '***************************************************************************/
#Region " Web Form Designer Generated Code "

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()

  End Sub

#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ClientVendorAllowed = True
    InitPage()
    moCF.Session = s
    ' A missing preference counts as 0, and any nonzero value turns the reason requirement on.
    mbShowRejectReason = (u.OverrideNull(f.GetPreference(s.CompanyKey, "RequestRejectReason"), 0) <> 0)
    ' A blank or missing query value gives key 0.
    mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0)
    'if we are a lab case redirect to the correct request page
    If Not IsPostBack Then

      ' Checked only on first load, so postbacks never redirect to the lab page.
      If hasLab("platProjectRequest") Then

        Dim labUrl As String = "../platinum/default.aspx?aid=projects.request.edit&k="
        'different url if we're on local dev
        If u.GetAppSetting("InstallLocation").ToLower() = "development" Then
          ' The setting is lowered first, so any casing of "development" picks this path; the
          ' request key is appended as k.
          labUrl = "../../WJApp/default.aspx?aid=projects.request.edit&k="
        End If
        Response.Redirect(labUrl & mlRequestKey)
        ' Stops the rest of Page_Load from building buttons and tabs for a page that is leaving.
        Exit Sub 'no more processing to do here

      Else

        ' Order matters: the request fields come first, then the step lookup, which may close the
        ' window or redirect if the user is not assigned.
        GetData()
        GetApprovalData()
        GetSpecs()

      End If

    Else
      ' Runs on every postback before the switch, so Update gets a fresh step key and an
      ' unassigned user is redirected before acting.
      GetApprovalData()
      GetButton("Save", "CommandButton")

      msComments = u.OverrideBlank(Request.Form("Comments"))
      ' A blank reason posts as 0, which ValidateForm treats as "no reason chosen".
      mlRequestRejectReasonKey = u.OverrideBlank(Request.Form("RequestRejectReasonKey"), 0, "")

      Select Case msCommandButton

        Case "Approve"
          miAction = ApprovalProcess.ActionType.Approve
          ' On failure the request and specs are reloaded so the page redraws with the error
          ' instead of closing.
          If ValidateForm() Then
            Update()
            CloseForm()
          Else
            GetData()
            GetSpecs()
          End If

        Case "Reject"
          miAction = ApprovalProcess.ActionType.Reject
          If ValidateForm() Then
            Update()
            CloseForm()
          Else
            GetData()
            GetSpecs()
          End If

        Case "Edit"
          Response.Redirect(u.BuildLink("../requests/request_detail.aspx", "RequestKey=" & mlRequestKey))

        Case "Print"
          ' GetData fills the page fields before the report runs with RequestKey as its parameter.
          GetData()
          AddParam("RequestKey", mlRequestKey)
          RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectRequest, True)

      End Select

    End If

    With ctlFormButtons
      .AddButton(" Approve ")
      .AddButton(" Reject ")
      .StatusMsg = msStatus
    End With

    With ctlFormTabs
      If s.ClientVendorLogin Then
        .CCSection = CCSection.Client
      Else
        .CCSection = CCSection.Staff
      End If

      .AddCrumb("Project Request", True)
      ' The Edit action appears only for users holding the pr_editrequests right.
      If s.Right("pr_editrequests") Then
        .AddAction("Edit Request", "Submit('Edit');")
      End If
      .AddAction("Print", "Submit('Print');")

    End With

    AddSecondButton()
    AddField("RequestKey", mlRequestKey)

  End Sub
  ''' <summary>
  ''' Only queues a script that closes the browser window; the rest of the request still runs and
  ''' renders.
  ''' </summary>
  Private Sub CloseForm()
    AddScript("WindowClose", "window.close();")
  End Sub
  Private Sub Cancel()
    CloseForm()
  End Sub

  '/***************************************************************************
  '   This function gets the approval steps setup for the particular request
  '***************************************************************************/
  Private Sub GetApprovalData()
    Dim dv As DataView

    d.RemoveParameters()
    d.AddParameter("@Entity", "ProjectRequest")
    d.AddParameter("@EntityKey", mlRequestKey)

    Dim ap As New GALTEVIO.Modules.Common.ApprovalProcess

    ' When there is no current step, rStep keeps its previous value.
    If ap.GetCurrentStep("ProjectRequest", mlRequestKey) Then
      rStep = ap.CurrentStep

    End If

    ' A Nothing user view means nothing is left to approve, so the window is closed with an alert.
    dv = ap.Users

    If dv Is Nothing Then
      AddErrorShowAlertScript("This request has already been approved.")
      CloseForm()
    Else
      ' Restricts the view to the signed-in user; only the first matching row is used.
      dv.RowFilter = "AssignedUserKey = " & s.UserKey

      If dv.Count > 0 Then

        Dim drv As DataRowView
        drv = dv(0)
        mlApprovalStepUserKey = u.OverrideNull(drv("ApprovalStepUserKey"), 0)
        mlApprovalStepKey = u.OverrideNull(drv("ApprovalStepKey"), 0)
        msLastComments = u.OverrideNull(drv("LastComments"), "")

      Else
        ' yikes, can't find the user, that can happen if they were reassigned the previous action
        ' clear the datagrid
        ' send them back to the request near the end
        u.logDebug("User Not assigned: " & dv.RowFilter)
        u.logDebug("Step: " & rStep("Subject"))
        ' Clears the filter so every assigned user key on the step is logged before the redirect.
        dv.RowFilter = ""

        For Each drvu As DataRowView In dv
          u.logDebug(drvu("AssignedUserKey"))
        Next

        Response.Redirect(u.BuildLink("../requests/request_detail.aspx", "RequestKey=" & mlRequestKey))
      End If

    End If


  End Sub
  ''' <summary>
  ''' Loads the request through sptRequestGet into the page fields, with nulls turned into 0 or "",
  ''' then binds its attachments.
  ''' </summary>
  Private Sub GetData()
    d.RemoveParameters()
    d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey)

    row = d.ExecuteDataRow("sptRequestGet")

    If d.Populated Then
      mlRequestKey = u.OverrideNull(row("RequestKey"), 0)
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
      mlClientKey = u.OverrideNull(row("ClientKey"), 0)
      mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
      mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
      msRequestID = u.OverrideNull(row("RequestID"), "")
      miStatus = u.OverrideNull(row("Status"), 0)
      miCancelled = u.OverrideNull(row("Cancelled"), 0)
      mlEnteredByKey = u.OverrideNull(row("EnteredByKey"), 0)
      miDisplayProjectFields = u.OverrideNull(row("DisplayProjectFields"), 0)
      miDisplayClientProjNbr = u.OverrideNull(row("DisplayClientProjNbr"), 0)
      msRequestedBy = u.OverrideNull(row("RequestedBy"), "")
      msNotifyEmail = u.OverrideNull(row("NotifyEmail"), "")
      msSubject = u.OverrideNull(row("Subject"), "")
      mlClientProjectNumber = u.OverrideNull(row("ClientProjectNumber"), "")
      msProjectDescription = u.OverrideNull(row("ProjectDescription"), "")
      mdtePRDueDate = u.OverrideNull(row("DueDate"), "")
      ' Example: Status 1 with Cancelled 1 shows "Cancelled"; a status outside 1–4 leaves
      ' msStatusName unchanged.
      Select Case miStatus
        Case 1
          Select Case miCancelled
            Case 0 : msStatusName = "Not Sent for Approval"
            Case 1 : msStatusName = "Cancelled"
          End Select
        Case 2 : msStatusName = "Sent for Approval"
        Case 3 : msStatusName = "Rejected"
        Case 4 : msStatusName = "Approved"
      End Select

      ' Builds the client label as "CustomerID - CompanyName".
      msClient = u.OverrideNull(row("CustomerID")) & " - " & u.OverrideNull(row("CompanyName"))

      ' attachments
      d.RemoveParameters()
      d.AddParameter("@AssociatedEntity", "ProjectRequest")
      d.AddParameter("@EntityKey", mlRequestKey)
      Attachments.Theme = mlTheme
      Attachments.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
      Attachments.DataBind()
      ' The attachment grid and its table row show only when the list returned rows.
      Attachments.Visible = d.Populated
      trAttachments.Visible = d.Populated

    Else
      msErrors = d.ErrorsHTML()
    End If
  End Sub
  ''' <summary>
  ''' Binds the spec sheets linked to this request to PageList.
  ''' </summary>
  Private Sub GetSpecs()

    d.RemoveParameters()
    d.AddParameter("@Entity", "ProjectRequest")
    d.AddParameter("@EntityKey", mlRequestKey)
    PageList.DataSource = d.ExecuteDataView("sptSpecSheetGetList")
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()
  End Sub
  ''' <summary>
  ''' Renders the request's header custom fields without table tags; depends on GetData having set
  ''' mlCustomFieldKey.
  ''' </summary>
  Protected Function GetHeaderCF() As String
    moCF.ObjectFieldSetKey = u.OverrideBlank(mlCustomFieldKey, 0)
    moCF.GetData()
    moCF.AddTableTags = False
    Return moCF.RenderForDisplay(s, False)
  End Function
  ''' <summary>
  ''' Renders one row's custom fields with fixed label and input widths and with table tags; the
  ''' shared renderer is re-keyed and reloaded each call.
  ''' </summary>
  Protected Function GetCF(ByVal row As DataRowView) As String

    moCF.ObjectFieldSetKey = u.OverrideNull(row("CustomFieldKey"), 0)
    moCF.LabelWidth = 150
    moCF.InputWidth = 350
    moCF.GetData()
    moCF.AddTableTags = True
    Return moCF.RenderForDisplay(s, False)
  End Function
  ''' <summary>
  ''' Re-reads the request, records the action on the approval step, then emails the requester and
  ''' sets the status when the outcome is final.
  ''' </summary>
  Private Sub Update()
    Dim cf As New GALTEVIO.Framework.Controls.CustomFields

    Dim ap As New GALTEVIO.Modules.Common.ApprovalProcess
    ap.ApprovalMessage = "You have been sent this project request to review and approve"
    ap.NotifyMessage = "You have been sent this message to notify you of a project request"

    cf.Session = s
    d.RemoveParameters()
    d.AddParameter("@RequestKey", mlRequestKey)

    rRequest = d.ExecuteDataRow("sptRequestGet")

    If d.Populated Then

      'Send message
      'add the request number to the subject of the form approval steps email notifications
      Dim msRequestNumber As String = u.OverrideNull(rRequest("RequestID"), "")
      If u.OverrideNull(rRequest("Subject"), "") <> "" Then
        msRequestNumber = msRequestNumber & "_" & u.OverrideNull(rRequest("Subject"))
      End If

      ap.ProjDisplayName = msRequestNumber
      ap.SubjectSuffix = " for your review and approval"
      ap.SubjectNotifySuffix = "has been reviewed and approved"

      'approved
      If miAction = ApprovalProcess.ActionType.Approve Then 'approve
        ' Any @@REQUESTNUMBER@@ token in the configured subject is replaced with the request
        ' number.
        ap.CustomEmailSubject = u.OverrideBlank(rRequest("ApproveEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", msRequestNumber)
        f.LogEvent(s, "Project Request", mlRequestKey, "Approved", 0, "This project request was approved.", msRequestNumber, "")
      Else 'rejected
        ap.CustomEmailSubject = u.OverrideBlank(rRequest("RejectEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", msRequestNumber)
        f.LogEvent(s, "Project Request", mlRequestKey, "Rejected", 0, "This project request was rejected.", msRequestNumber, "")
      End If

      ' Uses the step key found by GetApprovalData and the comments posted with the form.
      ap.Approve(mlApprovalStepKey, s.UserKey, miAction, msComments, "Project Request", s)

      Dim oSmtp As New SMTP(s)

      ' Requester mail is sent only when NotifyEmail passes validation.
      Dim bNotify As Boolean = u.ValidateEMail(rRequest("NotifyEmail"), "")
        If miAction = ApprovalProcess.ActionType.Approve Then
          ' True only once the whole approval process is finished; an intermediate approval skips
          ' the mail and the status change.
          If ap.ProcessComplete("ProjectRequest", mlRequestKey) Then ' approved
            If bNotify Then
            With oSmtp
              .AddTo(rRequest("NotifyEmail"))
              ' The mail body comes from the email_request page, and mail is sent only if that
              ' body was fetched.
              If .GetBodyFromPage(s.CompanyKey, "requests", u.BuildLink("email_request.aspx", "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RequestKey=" & mlRequestKey), , True) Then
                ' If no approve subject is configured, the default subject including the request
                ' number is used.
                .Subject = u.OverrideBlank(rRequest("ApproveEmailSubject"), "Your project request (" & msRequestNumber & ") has been reviewed and approved").ToString.Replace("@@REQUESTNUMBER@@", msRequestNumber)
                .ReplaceText("[MESSAGE]", "Your request has been reviewed and approved." & vbCrLf & "  Comments: " & msComments)
                ' Falls back to the system address when the approver has no email.
                .From = u.OverrideBlank(s.UserEmail, s.SystemEmail())
                .SendMail()
              End If
            End With
            End If

            'Mark as approved
            d.RemoveParameters()
            d.AddParameter("@RequestKey", mlRequestKey)
            d.AddParameter("@UserKey", s.UserKey)
            d.AddParameter("@Status", 4)

            d.ExecNonQuery("sptRequestUpdateStatus")

            msStatus = "(Approved)"

            ' Users who can edit requests are sent to the request detail; others fall through to
            ' closing the window.
            If s.Right("pr_editrequests") Then
              Response.Redirect(u.BuildLink("../requests/request_detail.aspx", "RequestKey=" & mlRequestKey))
            End If

          Else 'multiple approvals or second one approved - currently all must approve 

            msStatus = "(Approved)"
            CloseForm()

          End If

        Else

          'Send message
          Dim rejectMsg As String = ""
          Dim msRejectReason As String = ""
          ' The reason name is looked up only when a reason key above 0 was posted.
          If mlRequestRejectReasonKey > 0 Then
            d.RemoveParameters()
            msRejectReason = u.OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & mlRequestRejectReasonKey), "")
          End If

          ' Example: comments "Too costly" with reason "Budget" give "Comments: Too costly", a
          ' line break, then "  Reason: Budget".
          rejectMsg = "Comments: " & msComments
          If msRejectReason.Length > 0 Then
            rejectMsg = rejectMsg & vbCrLf & "  Reason: " & msRejectReason
          End If

          If bNotify Then
          With oSmtp

            ' If the body cannot be fetched, an error is recorded, but the status is still set to
            ' 3 below.
            If .GetBodyFromPage(s.CompanyKey, "requests", u.BuildLink("email_request.aspx", "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RequestKey=" & mlRequestKey), , True) Then
              .AddTo(rRequest("NotifyEmail"))
              .Subject = u.OverrideBlank(rRequest("RejectEmailSubject"), "Your project request (" & msRequestNumber & ") has been declined").ToString.Replace("@@REQUESTNUMBER@@", msRequestNumber)
              .ReplaceText("[MESSAGE]", rejectMsg)
              .From = u.OverrideBlank(s.UserEmail, s.SystemEmail())
              .SendMail()
            Else
              u.ErrorAdd("The request rejected, but there was a problem creating the email to notify the requester")
            End If

          End With
          End If

          ' Mark as rejected
          d.RemoveParameters()
          d.AddParameter("@RequestKey", mlRequestKey)
          d.AddParameter("@UserKey", s.UserKey)
          d.AddParameter("@Status", 3)
          d.AddParameter("@RequestRejectReasonKey", u.DBValue(mlRequestRejectReasonKey))

          d.ExecNonQuery("sptRequestUpdateStatus")

          msStatus = "(Rejected)"

        End If

      CloseForm()

      rRequest = Nothing
      row = Nothing
      cf = Nothing
      ap = Nothing

    End If

  End Sub
  ''' <summary>
  ''' Builds an anchor to request_detail carrying the attachment key, showing the theme's delete
  ''' icon.
  ''' </summary>
  Protected Function DeleteLink(ByVal row As DataRowView) As String
    Dim sbHTML As String
    sbHTML = u.BuildLink("<a href=""request_detail.aspx", "RequestKey=" & mlRequestKey & "&AttachmentKey=" & row("AttachmentKey")) & """>"
    sbHTML &= "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0></a>"
    Return sbHTML
  End Function

  ''' <summary>
  ''' Builds a dropdown of the company's active reject reasons with "Please select a reason" as
  ''' value 0, then reselects the posted reason so a failed validation keeps the choice.
  ''' </summary>
  Protected Function RequestRejectReasonDD() As String
    Dim sDD As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@Active", SqlDbType.SmallInt, 1)
    d.AddParameter("@RequestRejectReasonKey", mlRequestRejectReasonKey)
    sDD = u.DDBuildDropDown(d.ExecuteDataView("sptRequestRejectReasonGetList"), "ReasonName", "RequestRejectReasonKey", "Please select a reason", "0")
    sDD = u.DDSetSelected(sDD, mlRequestRejectReasonKey)
    Return sDD
  End Function
  ''' <summary>
  ''' A reason is required only when the preference is on and the action is Reject; for example,
  ''' Reject with key 0 adds an error. Any error already held by u also makes this return False.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    If mbShowRejectReason And mlRequestRejectReasonKey = 0 And miAction = ApprovalProcess.ActionType.Reject Then
      u.ErrorAdd("A rejection reason is required.")
    End If

    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If

  End Function
End Class


End Namespace
