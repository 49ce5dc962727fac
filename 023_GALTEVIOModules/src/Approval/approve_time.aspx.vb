' Shows a time sheet with its entries and its day and project summaries, so an approver can
' approve or reject it or open it for editing. First load reads TimeSheetKey from the query
' string, calls platinumRedirect, and loads the header. A postback reads the key and comments back
' from the form, runs the chosen action and reloads the header. Approve and Reject both set the
' sheet status through sptTimeSheetUpdateStatus, 4 or 3, along with the comments; only Reject
' emails the sheet owner.
Imports System
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework

Namespace Approval

Partial Public Class approve_time
  Inherits GALTEVIO.Framework.Page

  '/***************************************************************************
  ' Declaration Section 
  '***************************************************************************/
  Protected mlTimeSheetKey As Long

  Protected msTimeSheetHeader As String
  Protected miMode As Int16
  Protected msSourceName As String
  Protected msApprovalComments As String
  ''' <summary>
  ''' Set from ?mobile=; any nonzero value hides the tabs.
  ''' </summary>
  Protected mbMobile As Boolean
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

    InitPage()
    mbMobile = (u.OverrideBlank(Request.QueryString("mobile"), 0, "") <> 0)
    msListingPage = "approval_list.aspx"
    msSourceName = "Approvals"

    If Not IsPostBack Then

      ' A blank or missing key becomes 0.
      mlTimeSheetKey = u.OverrideBlank(QS("TimeSheetKey"), 0, "")

      ' With no key there is nothing to show, so the status is set and the window is closed.
      If mlTimeSheetKey = 0 Then 'clear

        msStatus = "No Data Returned"
        CloseForm()

      Else
        ' check for mobile update
        f.platinumRedirect(s.CompanyKey, Response, Functions.redirectEntity.Time, mlTimeSheetKey, True)
        ' end mobile check
        GetData()
        mbAddMode = False
      End If
    Else

      ' Reads the key from the posted field rather than the query string, so it must run before
      ' the switch.
      ReadForm()

      Select Case msCommandButton

        Case "Approve"
          Approve()
          CloseForm()

        Case "Reject"
          Reject()
          CloseForm()

        Case "Edit Timesheet"
          ' Opens the single-entry editor for this sheet with LinkSource=2.
          Response.Redirect(u.BuildLink("../time/singleentry.aspx", "TimeSheetKey=" & mlTimeSheetKey & "&LinkSource=2"))

      End Select

      ' Reloads the header after any status change.
      GetData()

    End If

    With ctlFormButtons
      .AddButton(" Approve ")
      .AddButton(" Reject ")
      ' Editing needs both rights; either one alone hides the button.
      If s.Right("billingeditanyone") And s.Right("accteditanytime") Then
        .AddButton("Edit Timesheet")
      End If
      .StatusMsg = msStatus
    End With

    AddSecondButton()

    With ctlFormTabs
      If mbMobile Then
        .Visible = False
      Else

        .Theme = CShort(mlTheme)
        If s.ClientVendorLogin Then 'vendor
          .CCSection = CCSection.Client
        Else
          .CCSection = CCSection.Staff
        End If
        .AddCrumb("Approve Time", "")
      End If
    End With

    ' Writes the key into the form so ReadForm can read it back on postback.
    AddField("TimeSheetKey", mlTimeSheetKey)

    ' Runs last on every request, so the lists reflect any status change made above.
    GetList()

  End Sub
  Private Sub CloseForm()
    AddScript("WindowClose", "window.close();")
  End Sub
  Private Sub ClearForm()

  End Sub
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"), "")
    ' A blank posted key becomes 0.
    mlTimeSheetKey = u.OverrideBlank(Request.Form("TimeSheetKey"), 0, "")

  End Sub
  Private Function ValidateForm() As Boolean

    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If

  End Function
  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub
  Private Sub GetData()

    d.RemoveParameters()
    d.AddParameter("@TimeSheetKey", mlTimeSheetKey)

    row = d.ExecuteDataRow("sptTimeSheetGet")

    If d.Populated Then

      Dim msName, msStartDate, msEndDate As String
      msName = u.OverrideNull(row("UserName"), "")
      msStartDate = u.OverrideNull(row("StartDate"), "")
      msEndDate = u.OverrideNull(row("EndDate"), "")

      ' The header has the form "Time Sheet for " plus the user name and the start and end dates
      ' formatted in the session culture.
      msTimeSheetHeader = "Time Sheet for " & msName & "  " & u.FormatDate(msStartDate, s.Culture, 0) & " - " & u.FormatDate(msEndDate, s.Culture, 0)

    Else
      ClearForm()
      msErrors = d.ErrorsHTML()
    End If

  End Sub
  Private Sub GetList()

    d.RemoveParameters()
    d.AddParameter("@TimeSheetKey", mlTimeSheetKey)

    PageList.DataSource = d.ExecuteDataView("sptTimeGetList")
    PageList.s = s
    PageList.Theme = mlTheme
    DaySummaryList.DataSource = d.ExecuteDataView("sptTimeSheetDaySummary")
    ProjectSummaryList.DataSource = d.ExecuteDataView("sptTimeSheetProjectSummary")

    DataBind()

  End Sub
  ''' <summary>
  ''' Sets status 4 with the comments and refreshes the header; no email is sent.
  ''' </summary>
  Private Sub Approve()

    Dim oSmtp As New SMTP(s)

    d.RemoveParameters()
    d.AddParameter("@Approver", s.UserKey)
    d.AddParameter("@TimeSheetKey", mlTimeSheetKey)
    d.AddParameter("@Status", 4) 'Approved
    d.AddParameter("@ApprovalComments", msApprovalComments)
    d.ExecNonQuery("sptTimeSheetUpdateStatus")

    msStatus = "(Approved)"

    GetData()

  End Sub
  ''' <summary>
  ''' Sets status 3, then reloads so that row holds the owner's UserEmail before the notice is sent.
  ''' </summary>
  Private Sub Reject()
    Dim oSmtp As New SMTP(s)

    d.RemoveParameters()
    d.AddParameter("@Approver", s.UserKey)
    d.AddParameter("@TimeSheetKey", mlTimeSheetKey)
    d.AddParameter("@Status", 3) 'Rejected
    d.AddParameter("@ApprovalComments", msApprovalComments)
    d.ExecNonQuery("sptTimeSheetUpdateStatus")

    msStatus = "(Rejected)"

    GetData()

    With oSmtp
      ' The body is built from emailtimesheet with Action=3; if it cannot be fetched, an error is
      ' recorded and nothing is sent.
      If .GetBodyFromPage(s.CompanyKey, "time", u.BuildLink("emailtimesheet.aspx", "Action=3&CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&TimeSheetKey=" & mlTimeSheetKey), , True) Then
        .From = u.OverrideBlank(s.UserEmail, s.SystemEmail())
        .Subject = "Your time sheet has been rejected"
        .AddTo(u.OverrideNull(row("UserEmail")))
        .SendMail()
      Else
        u.ErrorAdd("There was a problem sending the email")
      End If
    End With

  End Sub


End Class
End Namespace
