' Shows one estimate or change order to the person who must decide on it, and lets them approve
' it, reject it or print it. Page_Load reads the estimate key and calls GetData, which fills the
' page fields and sends away users who are not the pending approver. On postback it reads the
' form, checks it, and then runs Approve, Reject or a report run according to the button pressed.
' Approve and Reject write the new status through sptEstimateChangeStatus and then call SendEmail.
' SendEmail reloads the record into the same protected fields that FormatBody and FormatGreeting
' read, so those fields must be filled before either builder runs. ApprovedQtyDD turns the expense
' labels into dropdown options.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports

Namespace Approval
	Public Class approve_estimate
		Inherits ReportPage

		Protected mlChangeOrderKey As Long
		Protected miMode As Short
		Protected msSourceName As String
		Protected msChangeOrderNumber As String
		Protected mdteChangeOrderDate As String
		Protected msSubject As String
		Protected msDescription As String
		Protected PageList As GALTEVIO.Framework.Controls.DataGrid

		Protected mlEstimateKey As Long
		Protected mlProjectKey As Long
		Protected mlLeadKey As Long = 0
		Protected mlCampaignKey As Long = 0
		Protected msProjectNumber As String
		Protected msLeadSubject As String = ""
		Protected msCampaignName As String = ""
		Protected msProjectName As String
		Protected msClientName As String
		Protected msEstimateName As String
		Protected mdteDateAdded As String
		Protected msEstDescription As String
    ''' <summary>
    ''' Key of the internal approver. It is compared with the current user to decide log wording,
    ''' Edit button visibility, validation and which mail branch runs.
    ''' </summary>
    Protected mlInternalApprover As Long
    ''' <summary>
    ''' Filled only in SendEmail. A status suffix such as " (Approved)" is appended to it before it
    ''' is printed in a mail body.
    ''' </summary>
    Protected msInternalApproverName As String
    ''' <summary>
    ''' Zero means the estimate has no external approver. A nonzero value changes the approver rows
    ''' in FormatBody and the routing in ValidateForm and SendEmail.
    ''' </summary>
    Protected mlExternalApprover As Long
    Protected msExternalApproverName As String
		Protected msInternalComments As String
		Protected msExternalComments As String
    Protected msInternalSubmitComments As String
    Protected mlApprovedQty As Long
		''' <summary>
		''' Expense1 to Expense6 are the labels for dropdown options 1 to 6 in ApprovedQtyDD. A
		''' blank label produces no option.
		''' </summary>
		Protected msExpense1 As String
		Protected msExpense2 As String
		Protected msExpense3 As String
		Protected msExpense4 As String
    Protected msExpense5 As String
    Protected msExpense6 As String
    ''' <summary>
    ''' Copied from MultipleQty in GetData. When it is 1, ValidateForm requires the deciding
    ''' approver to pick a nonzero quantity.
    ''' </summary>
    Protected miShowApprovedQty As Int32
		''' <summary>
		''' Holds the option HTML for the quantity dropdown. It is rebuilt on every load, after any
		''' postback work.
		''' </summary>
		Protected msApprovedQtyDD As String
    Protected miChangeOrder As Int32
    Protected miMultipleQty As Short
    ''' <summary>
    ''' Sum of EstimateTotal and TaxableTotal, each read with a third argument of 2. For example,
    ''' 100.00 and 8.25 give 108.25, which FormatBody prints as the Total row.
    ''' </summary>
    Protected mcTotal As Double
    Protected mbMobile As Boolean
    Protected mbClientLogin As Boolean
    ''' <summary>
    ''' A value above zero, together with the NewLayoutDesign lab flag, selects the designer report
    ''' instead of the standard estimate report.
    ''' </summary>
    Protected mlLayoutKey As Long = 0
    Protected mbHasNewLayoutDesign As Boolean
		Protected msClientProjectNumber As String = ""
		''' <summary>
		''' Launch link for the estimate editor. It is built after GetData so that mlProjectKey is
		''' already loaded.
		''' </summary>
		Protected msEditLink As String = ""

		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()

		End Sub

		Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			' check for mobile device
			mbMobile = CLng(u.OverrideBlank(Request.QueryString("mobile"), 0, "")) <> 0

			' Read once per request. It only decides which report class View Details runs.
			mbHasNewLayoutDesign = hasLab("NewLayoutDesign")


			msListingPage = "approval_list.aspx"

			ClientVendorAllowed = True
			InitPage("", "")
			msSourceName = "Approvals"

			mlEstimateKey = CLng(u.OverrideBlank(QS("EstimateKey"), 0, ""))

			' Staff logins pass through the platinumRedirect call before anything else happens;
			' client/vendor logins skip it.
			mbClientLogin = Session("ClientVendorLogin")

			If Not mbClientLogin Then
				f.platinumRedirect(Session("CompanyKey"), Response, Functions.redirectEntity.Estimate, mlEstimateKey)
			End If

			' A missing or zero key returns to the listing before any data is read. Otherwise
			' GetData loads the record and may itself redirect.
			If mlEstimateKey = 0 Then
				Response.Redirect(msListingPage)
			Else
				GetData()
			End If

			msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=pmEstimateEdit&actionkey=" & mlEstimateKey & "&initobjectparms=ProjectKey&initobjectvals=" & mlProjectKey)

			' ReadForm runs after GetData, so the posted quantity and comments replace the values
			' just loaded from the database.
			If IsPostBack Then
				ReadForm()

				' Buttons are only acted on when no errors have been recorded so far in this
				' request.
				If u.ErrorCount = 0 Then
					Select Case msCommandButton
						Case "Approve"
							If ValidateForm() Then
								Approve()

								' Logging and closing only happen while msStatus reads
								' "(Approved)". When Approve maps a negative return code to a
								' message, that text stays in msStatus and is shown through
								' StatusMsg, and the window stays open.
								If msStatus = "(Approved)" Then
                ' The wording depends only on whether the current user is the internal approver.
                ' Every other user, including the external approver, is logged as the client.
                If mlInternalApprover = Session("UserKey") Then
                  f.LogEvent(s, "Estimate", mlEstimateKey, "Estimate Approval", glProjectKey, "Estimate " & msEstimateName & " was approved internally", msProjectNumber)
                Else
                  f.LogEvent(s, "Estimate", mlEstimateKey, "Estimate Approval", glProjectKey, "Estimate " & msEstimateName & " was approved by the client", msProjectNumber)
                End If

								CloseForm()
								End If
							End If
						' Reject sets msStatus itself, so after validation the event is always
						' logged and the window always closes.
						Case "Reject"
							If ValidateForm() Then
								Reject()

                ' Uses the same internal-versus-client rule as the approve log above.
                If mlInternalApprover = Session("UserKey") Then
                  f.LogEvent(s, "Estimate", mlEstimateKey, "Estimate Approval", glProjectKey, "Estimate " & msEstimateName & " was rejected internally", msProjectNumber)
                Else
                  f.LogEvent(s, "Estimate", mlEstimateKey, "Estimate Approval", glProjectKey, "Estimate " & msEstimateName & " was rejected by the client", msProjectNumber)
                End If


								CloseForm()
							End If
						Case "View Details"
							' Saves the chosen quantity first so the report is produced after it
							' is stored. A zero selection skips the save.
							If mlApprovedQty > 0 Then UpdateApprovedQty()
              ' The designer report takes lower-case "estimateKey" plus "layoutKey". The standard
              ' report takes only "EstimateKey".
              If mlLayoutKey > 0 And mbHasNewLayoutDesign Then
                AddParam("estimateKey", mlEstimateKey)
                AddParam("layoutKey", mlLayoutKey)
                RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Estimate)
              Else
                AddParam("EstimateKey", mlEstimateKey)
                RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectEstimate)
              End If
					End Select
				End If
			End If

			' Built after postback handling, so it uses the expense labels that GetData loaded on
			' this request.
			msApprovedQtyDD = ApprovedQtyDD()

			With ctlFormButtons
				.AddButton(" View Details ")
				.AddButton("  Approve  ")
				.AddButton("  Reject  ")
				' The edit button needs both the prjeditestimate right and the current user being
				' the internal approver. Any other user sees only the three decision buttons.
				If s.Right("prjeditestimate") And mlInternalApprover = Session("UserKey") Then
					.AddButton(" Edit Estimate ", "OpenWindow(600, 800, '" & msEditLink & "');")
				End If

				.StatusMsg = msStatus
			End With

			With ctlFormTabs

        ' On mobile the whole tab control is hidden, so no theme, section or crumb is set.
        If mbMobile Then
          .Visible = False
        Else
          .Theme = mlTheme

          If s.ClientVendorLogin Then
            .CCSection = Framework.Controls.CCSection.Client
          Else
            .CCSection = Framework.Controls.CCSection.Staff
          End If

          ' A ChangeOrder value of exactly 1 switches the crumb label. Every other value,
          ' including 0, counts as an estimate.
          If miChangeOrder = 1 Then
            .AddCrumb("Change Order")
          Else
            .AddCrumb("Estimate")
          End If
        End If

			End With

			AddSecondButton()
			AddField("EstimateKey", mlEstimateKey)


		End Sub

		Private Sub CloseForm()
			AddScript("WindowClose", "window.close();")
		End Sub

		Private Sub ClearForm()
		End Sub

		Private Sub ReadForm()

			' Runs before the form fields are read, on every postback.
			GetButton("Save")

			' A blank posted quantity becomes 0. ValidateForm reads 0 as no selection.
			mlApprovedQty = u.OverrideBlank(Request.Form("ApprovedQty"), 0, "")
			' Comments are read without a default. Approve and Reject later turn blanks into empty
			' strings.
			msInternalComments = u.OverrideBlank(Request.Form("InternalComments"))
			msExternalComments = u.OverrideBlank(Request.Form("ExternalComments"))

		End Sub

		Private Function ValidateForm() As Boolean

			' The quantity rule applies only to the user whose decision is final. That is the
			' internal approver when there is no external approver, or else the external approver.
			' Example: internal 7, external 9. User 7 skips the rule. User 9, with
			' miShowApprovedQty 1 and quantity 0, gets the error.
			If (mlInternalApprover = s.UserKey And mlExternalApprover = 0) Or mlExternalApprover = s.UserKey Then
				If miShowApprovedQty = 1 And mlApprovedQty = 0 Then u.ErrorAdd("Please select an option to approve")
			End If

			' Returns False if any error has been counted so far in the request, not only the one
			' added here.
			If u.ErrorCount > 0 Then Return False

			Return True

		End Function

		Private Sub Cancel()

			CloseForm()

		End Sub

		Private Sub GetData()

			' Reset first so that a record that is not found leaves the quantity dropdown off.
			miShowApprovedQty = 0

			d.RemoveParameters()
      d.AddParameter("@EstimateKey", mlEstimateKey)
			row = d.ExecuteDataRow("sptEstimateGet")
			If d.Populated Then
        ' Users with the prjeditestimate right skip every access check below. For all others, a
        ' null status counts as 1 and a null approver as 0.
        If Not s.Right("prjeditestimate") Then
          ' The page is only open while the internal status is 2, or the external status is 2 or
          ' 4. Any other combination returns to the listing.
          If Not (CLng(u.OverrideNull(row("InternalStatus"), 1)) = 2 Or CLng(u.OverrideNull(row("ExternalStatus"), 1)) = 2 Or CLng(u.OverrideNull(row("ExternalStatus"), 1)) = 4) Then Response.Redirect(msListingPage)

          ' When the internal status is 2, only the internal approver may stay. When it is 4, the
          ' external status must be 2 or 4 and the user must be the external approver. For
          ' example, internal 3 with external 2 passes the first check but is redirected here.
          If CLng(u.OverrideNull(row("InternalStatus"), 1)) = 2 Then
            If Not CLng(u.OverrideNull(row("InternalApprover"), 0)) = s.UserKey Then Response.Redirect(msListingPage)
          Else
            If CLng(u.OverrideNull(row("InternalStatus"), 1)) = 4 Then
              If CLng(u.OverrideNull(row("ExternalStatus"), 1)) = 2 Or CLng(u.OverrideNull(row("ExternalStatus"), 1)) = 4 Then
                If Not CLng(u.OverrideNull(row("ExternalApprover"), 0)) = s.UserKey Then Response.Redirect(msListingPage)
              Else
                Response.Redirect(msListingPage)
              End If
            Else
              Response.Redirect(msListingPage)
            End If
          End If
        End If
        ' An external status of 4 presets the status message, so the button bar shows "(Approved)"
        ' before any action.
        If CLng(u.OverrideNull(row("ExternalStatus"), 1)) = 4 Then msStatus = "(Approved)"
				mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
				msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
				msProjectName = u.OverrideNull(row("ProjectName"), "")
				msEstimateName = u.OverrideNull(row("EstimateName"), "")
				mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
				' The description is trimmed here. SendEmail reloads it without trimming.
				msEstDescription = u.OverrideNull(row("EstDescription"), "").Trim
				msExpense1 = u.OverrideNull(row("Expense1"), "")
				msExpense2 = u.OverrideNull(row("Expense2"), "")
				msExpense3 = u.OverrideNull(row("Expense3"), "")
				msExpense4 = u.OverrideNull(row("Expense4"), "")
        msExpense5 = u.OverrideNull(row("Expense5"), "")
        msExpense6 = u.OverrideNull(row("Expense6"), "")

        mlInternalApprover = u.OverrideNull(row("InternalApprover"), 0)
        mlExternalApprover = u.OverrideNull(row("ExternalApprover"), 0)

        miChangeOrder = u.OverrideNull(row("ChangeOrder"), 0)
        miMultipleQty = u.OverrideNull(row("MultipleQty"), 0)
        ' Each total defaults to 0.0 when null, so a missing taxable part adds nothing.
        mcTotal = u.OverrideNull(row("EstimateTotal"), 0.0, 2) + u.OverrideNull(row("TaxableTotal"), 0.0, 2)

        ' The quantity dropdown is required exactly when the estimate allows multiple quantities
        ' (value 1).
        miShowApprovedQty = miMultipleQty

        msInternalComments = u.OverrideNull(row("InternalComments"), "")
        msExternalComments = u.OverrideNull(row("ExternalComments"), "")
        mlLayoutKey = u.OverrideNull(row("LayoutKey"), 0)
				msClientProjectNumber = u.OverrideNull(row("ClientProjectNumber"), "")
      Else
        ' No row for the key sends the user back to the listing.
        Response.Redirect(msListingPage)
      End If

    End Sub

		''' <summary>
		''' Stores only the selected quantity, so View Details can print with the choice applied.
		''' The status is not changed.
		''' </summary>
		Private Sub UpdateApprovedQty()

      d.RemoveParameters()
      d.AddParameter("@EstimateKey", mlEstimateKey)
      d.AddParameter("@ApprovedQty", mlApprovedQty)
      d.ExecNonQuery("sptEstimateUpdateApprovedQty")

    End Sub

    ''' <summary>
    ''' Writes status 4. A client/vendor login sends the external comments with Internal 0; a staff
    ''' login sends the internal comments with Internal 1. The selected quantity is passed along.
    ''' </summary>
    Private Sub Approve()
      d.RemoveParameters()
      d.AddParameter("@EstimateKey", mlEstimateKey)
      d.AddParameter("@Status", 4)
			If s.ClientVendorLogin Then
				d.AddParameter("@Comments", u.OverrideBlank(msExternalComments, ""))
			Else
				d.AddParameter("@Comments", u.OverrideBlank(msInternalComments, ""))
			End If
      d.AddParameter("@ApprovedQty", mlApprovedQty)
			If s.ClientVendorLogin Then
				d.AddParameter("@Internal", 0)
			Else
				d.AddParameter("@Internal", 1)
			End If
      d.ExecNonQuery("sptEstimateChangeStatus")

      ' A negative return code means the change was refused. -1, -2 and -3 get specific messages
      ' and any other negative a generic one. Zero or above counts as success, and only then is
      ' mail sent with status 4 and the current URL.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            msStatus = "There is no approver for this estimate"
          Case -2
            msStatus = "This estimate cannot be unapproved because it is on an approved campaign estimate"
          Case -3
            msStatus = "There is already an approved estimate for this Project"
          Case Else
            msStatus = "This estimate cannot be approved"
        End Select
      Else
        msStatus = "(Approved)"

        SendEmail(mlEstimateKey, 4, Request.Url.ToString)

			End If

    End Sub

    ''' <summary>
    ''' Writes status 3 and forces ApprovedQty to 0. The comment and Internal choice follow the same
    ''' login rule as Approve.
    ''' </summary>
    Private Sub Reject()
      d.RemoveParameters()
      d.AddParameter("@EstimateKey", mlEstimateKey)
      d.AddParameter("@Status", 3)
			If s.ClientVendorLogin Then
				d.AddParameter("@Comments", u.OverrideBlank(msExternalComments, ""))
			Else
				d.AddParameter("@Comments", u.OverrideBlank(msInternalComments, ""))
			End If
      d.AddParameter("@ApprovedQty", 0)
			If s.ClientVendorLogin Then
				d.AddParameter("@Internal", 0)
			Else
				d.AddParameter("@Internal", 1)
			End If
      d.ExecNonQuery("sptEstimateChangeStatus")
			' The return value is not read, so the status always becomes "(Rejected)" and mail
			' always follows.
			msStatus = "(Rejected)"

      SendEmail(mlEstimateKey, 3, Request.Url.ToString)

    End Sub

    ''' <summary>
    ''' Builds and sends the mail for a status change. It reloads the estimate and overwrites the
    ''' page fields that FormatBody and FormatGreeting read. Status 2 goes to the internal approver.
    ''' Decisions by the internal approver go to the submitter or onward to the external approver.
    ''' Decisions by the external approver go back to the submitter and the internal approver. A
    ''' final approval also goes to the notification lists.
    ''' </summary>
    Sub SendEmail(ByVal lEstimateKey As Long, ByVal lStatus As Int16, ByVal sURL As String)

      ' This only decides whether the internal submit comments go into the request forwarded to
      ' the external approver.
      Dim bSendComments As Boolean = IIf(s.HasCustomization("includeestimatecomments"), True, False)

      Dim oSmtp As New SMTP(s)
      Dim sSubject As String
      Dim sBody As String
      Dim lCompanyKey As Long
      Dim lUserKey As Long
      Dim sSenderEmail As String
      Dim sSenderName As String
      Dim lEnteredBy As Long
      Dim sEnteredByEmail As String
      Dim sInternalApproverEmail As String
      Dim sExternalApproverEmail As String
      Dim lInternalStatus As Short
      Dim lExternalStatus As Short
      Dim iNotify As Int16
      Dim rowProject As DataRow
      Dim lProjectOffice As Long

      lUserKey = s.UserKey
      ' When the user has no email address, the system address is used as the sender.
      sSenderEmail = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
      sSenderName = s.UserName

      ' Set because FormatBody builds its approve and print links from this field, not from the
      ' argument.
      mlEstimateKey = lEstimateKey

      d.RemoveParameters()
      d.AddParameter("@EstimateKey", lEstimateKey)
      ' Reloads after the status change, so lInternalStatus and lExternalStatus below reflect the
      ' new decision.
      row = d.ExecuteDataRow("sptEstimateGet")
      lCompanyKey = u.OverrideNull(row("CompanyKey"), 0)

      miChangeOrder = u.OverrideNull(row("ChangeOrder"), 0)
      msEstimateName = u.OverrideNull(row("EstimateName"), "")
      msProjectName = u.OverrideNull(row("ProjectName"), "")
      msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
      msClientName = u.OverrideNull(row("FullClientName"), "")
      msEstDescription = u.OverrideNull(row("EstDescription"), "")
      mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
      msInternalComments = u.OverrideNull(row("InternalComments"), "")
      msExternalComments = u.OverrideNull(row("ExternalComments"), "")
      msInternalSubmitComments = u.OverrideNull(row("InternalSubmitComments"), "")
      mlInternalApprover = u.OverrideNull(row("InternalApprover"), 0)
      msInternalApproverName = u.OverrideNull(row("InternalApproverName"), "")
      mlExternalApprover = u.OverrideNull(row("ExternalApprover"), 0)
      msExternalApproverName = u.OverrideNull(row("ExternalApproverName"), "")
      lInternalStatus = u.OverrideNull(row("InternalStatus"), 0)
      lExternalStatus = u.OverrideNull(row("ExternalStatus"), 0)
      lEnteredBy = u.OverrideNull(row("EnteredBy"), 0)
      ' A null submitter address falls back to the current user's address. That then equals the
      ' sender, which suppresses the mails that skip the sender.
      sEnteredByEmail = u.OverrideNull(row("EnteredByEmail"), s.UserEmail)
      sInternalApproverEmail = u.OverrideNull(row("InternalApproverEmail"), "")
      sExternalApproverEmail = u.OverrideNull(row("ExternalApproverEmail"), "")

      mcTotal = u.OverrideNull(row("EstimateTotal"), 0.0, 2) + u.OverrideNull(row("TaxableTotal"), 0.0, 2)

			mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
			mlLeadKey = u.OverrideNull(row("LeadKey"), 0)
			mlCampaignKey = u.OverrideNull(row("CampaignKey"), 0)
			msLeadSubject = u.OverrideNull(row("LeadSubject"), "")
			msCampaignName = u.OverrideNull(row("CampaignName"), "")
			msClientProjectNumber = u.OverrideNull(row("ClientProjectNumber"), "")
      ' Without a project the office is 0. That turns off office-based recipients, because case 3
      ' also requires OfficeKey > 0.
      If mlProjectKey > 0 Then
        rowProject = f.GetProjectRow(mlProjectKey)
        lProjectOffice = u.OverrideNull(rowProject("OfficeKey"), 0)
      Else
        lProjectOffice = 0
      End If

      ' Status 2 is a submission. The internal approver is mailed unless that address is the
      ' sender's own.
      If lStatus = 2 Then
        If Not sInternalApproverEmail = sSenderEmail Then
          sBody = FormatBody(lStatus, sSenderName, sURL, msInternalComments, mlInternalApprover, msInternalSubmitComments)
          sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName, " has been submitted for your approval ")
          ' The project number is appended only when it is not blank and the record is not a
          ' change order.
          If Not u.OverrideBlank(msProjectNumber, "") = "" And Not miChangeOrder = 1 Then
            sSubject = sSubject & " for project " & msProjectNumber
          End If


          With oSmtp
            .AddTo(sInternalApproverEmail)
            .From = sSenderEmail
            .Subject = sSubject
            .SetHTMLBody(sBody)
            .SendMail()
          End With
        End If
      Else
        ' This branch runs for decisions made by the internal approver. If the same user is also
        ' the external approver, the branch further down runs as well.
        If mlInternalApprover = lUserKey Then
          ' Unapprovals (1) and rejections (3) are sent from the internal approver's address to
          ' the submitter. The submitter is skipped when they are the sender or have no address.
          If lStatus = 1 Then
            If sEnteredByEmail.Length > 0 And Not sEnteredByEmail = sSenderEmail Then
              sBody = FormatBody(lStatus, sSenderName, "", msInternalComments, lEnteredBy, "")
              sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)
              With oSmtp
                .AddTo(sEnteredByEmail)
                .From = sInternalApproverEmail
                .Subject = sSubject
                .SetHTMLBody(sBody)
                .SendMail()
              End With
            End If
          End If
          If lStatus = 3 Then
            If sEnteredByEmail.Length > 0 And Not sEnteredByEmail = sSenderEmail Then
              sBody = FormatBody(lStatus, sSenderName, "", msInternalComments, lEnteredBy, "")
              sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)
              With oSmtp
                .AddTo(sEnteredByEmail)
                .From = sInternalApproverEmail
                .Subject = sSubject
                .SetHTMLBody(sBody)
                .SendMail()
              End With
            End If
          End If
          ' When the internal approver approves, a request is forwarded to the external approver
          ' if one exists. Otherwise the submitter is told directly.
          If lStatus = 4 Then
            If mlExternalApprover > 0 Then
              If sExternalApproverEmail.Length > 0 Then
                If bSendComments Then
                  ' The body is built with status 2, so its heading reads "submitted for
                  ' approval". Passing a nonblank sURL together with the approver key adds the
                  ' tokenised approve links.
                  sBody = FormatBody(2, sSenderName, "client.estimates.review", msInternalComments, mlExternalApprover, msInternalSubmitComments)
                Else
                  sBody = FormatBody(2, sSenderName, "client.estimates.review", msInternalComments, mlExternalApprover)
                End If
                If miChangeOrder = 1 Then
                  sSubject = "Please approve this change order online"
                Else
                  sSubject = "Please approve this estimate online"
                End If
                If Not u.OverrideBlank(msProjectNumber, "") = "" And Not miChangeOrder = 1 Then
                  sSubject = sSubject & " for project " & msProjectNumber
                End If
                With oSmtp
                  .AddTo(sExternalApproverEmail)
                  .From = sInternalApproverEmail
                  .Subject = sSubject
                  .SetHTMLBody(sBody)
                  .SendMail()
                End With
                ' A fresh mail object is used so the external approver's address is not carried
                ' into the notification mail.
                oSmtp = New SMTP(s)
                With oSmtp
                  ' These suffixes show in the Internal Approver and External Approver rows, which
                  ' FormatBody prints because mlExternalApprover > 0.
                  msInternalApproverName = msInternalApproverName & " (Approved)"
                  msExternalApproverName = msExternalApproverName & " (Submitted)"
                  sBody = FormatBody(4, sSenderName, "", msExternalComments, lEnteredBy)
                  sSubject = FormatGreeting(4, miChangeOrder, sSenderName)

                  d.RemoveParameters()
                  ' The company list is filtered by each row's Value. 1 adds every row, 2 only
                  ' rows assigned to the project, and 3 only rows whose nonzero office matches the
                  ' project's office. Other values and invalid addresses are skipped.
                  d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
                  d.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
                  d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
                  Dim dv As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")
                  If d.Populated Then
                    For Each oRow As Object In dv
                      If u.ValidateEMail(u.OverrideNull(oRow("Email"))) Then
                        Dim lValue As Long = u.OverrideNull(oRow("Value"), 0)
                        Select Case lValue
                          Case 1
                            .AddTo(u.OverrideNull(oRow("Email")))
                          Case 2
                            If u.OverrideNull(oRow("AssignedToProject"), 0) = 1 Then
                              .AddTo(u.OverrideNull(oRow("Email")))
                            End If
                          Case 3
                            If u.OverrideNull(oRow("OfficeKey"), 0) = lProjectOffice And u.OverrideNull(oRow("OfficeKey"), 0) > 0 Then
                              .AddTo(u.OverrideNull(oRow("Email")))
                            End If
                        End Select
                      End If
                    Next
                  End If

                  .From = sSenderEmail
                  .Subject = sSubject
                  .SetHTMLBody(sBody)
                  .SendIndividual = True
                  .SendMail()
                End With
              End If
            Else
              ' There is no external approver here, so the submitter gets the approval notice.
              ' They are skipped if they have no address or are the sender.
              If sEnteredByEmail.Length > 0 Then
                If Not sEnteredByEmail = sSenderEmail Then
                  sBody = FormatBody(lStatus, sSenderName, "", msInternalComments, lEnteredBy)
                  sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)
                  With oSmtp
                    .AddTo(sEnteredByEmail)
                    .From = sInternalApproverEmail
                    .Subject = sSubject
                    .SetHTMLBody(sBody)
                    .SendMail()
                  End With
                End If
              End If
            End If
          End If
        End If
        ' Rejections and approvals by the external approver go to the submitter and the internal
        ' approver, whichever have addresses, sent from the external approver's address.
        If mlExternalApprover = s.UserKey Then
          If lStatus = 3 Or lStatus = 4 Then
            If sEnteredByEmail.Length > 0 Or sInternalApproverEmail.Length > 0 Then
              sBody = FormatBody(lStatus, sSenderName, "", msExternalComments, mlInternalApprover)
              sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)
              With oSmtp
                If sEnteredByEmail.Length > 0 Then .AddTo(sEnteredByEmail)
                If sInternalApproverEmail.Length > 0 Then .AddTo(sInternalApproverEmail)
                .From = sExternalApproverEmail
                .Subject = sSubject
                .SetHTMLBody(sBody)
                .SendIndividual = True
                .SendMail()
              End With
            End If
          End If
        End If
      End If

      ' Runs only for status 4 once the estimate is fully approved. That means an external
      ' approver exists and the reloaded external status is 4, or there is none and the internal
      ' status is 4. An internal approval that still waits on an external approver skips this.
      If lStatus = 4 And ((mlExternalApprover > 0 And lExternalStatus = 4) Or (mlExternalApprover = 0 And lInternalStatus = 4)) Then
        d.RemoveParameters()
        d.AddParameter("@EstimateKey", SqlDbType.Int, lEstimateKey)
        ' The per-estimate notify list decides which of the two branches below builds the
        ' recipient list. The body and subject are built the same way in both.
        Dim dv As DataView = d.ExecuteDataView("sptEstimateNotifyGetList")

        oSmtp = New SMTP(s)

        If dv.Count > 0 Then
          If mlExternalApprover > 0 And lExternalStatus = 4 Then
            ' Both names get " (Approved)" only for a final external approval. In the
            ' internal-only case the names stay unchanged.
            msInternalApproverName = msInternalApproverName & " (Approved)"
            msExternalApproverName = msExternalApproverName & " (Approved)"
          End If
          ' A final external approval carries the external comments and the external approver's
          ' key. An internal-only approval carries the internal comments and the internal
          ' approver's key.
          If lStatus = 4 And mlExternalApprover > 0 And lExternalStatus = 4 Then sBody = FormatBody(lStatus, sSenderName, "", msExternalComments, mlExternalApprover)
          If lStatus = 4 And mlExternalApprover = 0 And lInternalStatus = 4 Then sBody = FormatBody(lStatus, sSenderName, "", msInternalComments, mlInternalApprover)
          sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)

          With oSmtp
            For Each rowView As DataRowView In dv
              'send mail to user
              If u.OverrideNull(rowView("Email"), "").Length > 0 Then
                .AddTo(u.OverrideNull(rowView("Email"), ""))
              End If
            Next

            ' The same company notification filter as in the forwarding branch is added after the
            ' per-estimate addresses.
            d.RemoveParameters()
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
            d.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            Dim dv2 As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")
            If d.Populated Then
              For Each oRow As Object In dv2
                If u.ValidateEMail(u.OverrideNull(oRow("Email"))) Then
                  Dim lValue As Long = u.OverrideNull(oRow("Value"), 0)
                  Select Case lValue
                    Case 1
                      .AddTo(u.OverrideNull(oRow("Email")))
                    Case 2
                      If u.OverrideNull(oRow("AssignedToProject"), 0) = 1 Then
                        .AddTo(u.OverrideNull(oRow("Email")))
                      End If
                    Case 3
                      If u.OverrideNull(oRow("OfficeKey"), 0) = lProjectOffice And u.OverrideNull(oRow("OfficeKey"), 0) > 0 Then
                        .AddTo(u.OverrideNull(oRow("Email")))
                      End If
                  End Select
                End If
              Next
            End If

            .From = sSenderEmail
            .Subject = sSubject
            .SetHTMLBody(sBody)
            .SendIndividual = True
            .SendMail()
          End With
        Else
          ' With an empty per-estimate list, only the filtered company list receives the approval
          ' notice.
          If mlExternalApprover > 0 And lExternalStatus = 4 Then
            msInternalApproverName = msInternalApproverName & " (Approved)"
            msExternalApproverName = msExternalApproverName & " (Approved)"
          End If
          If lStatus = 4 And mlExternalApprover > 0 And lExternalStatus = 4 Then sBody = FormatBody(lStatus, sSenderName, "", msExternalComments, mlExternalApprover)
          If lStatus = 4 And mlExternalApprover = 0 And lInternalStatus = 4 Then sBody = FormatBody(lStatus, sSenderName, "", msInternalComments, mlInternalApprover)
          sSubject = FormatGreeting(lStatus, miChangeOrder, sSenderName)
          With oSmtp

            d.RemoveParameters()
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
            d.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            Dim dv2 As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")
            If d.Populated Then
              For Each oRow As Object In dv2
                If u.ValidateEMail(u.OverrideNull(oRow("Email"))) Then
                  Dim lValue As Long = u.OverrideNull(oRow("Value"), 0)
                  Select Case lValue
                    Case 1
                      .AddTo(u.OverrideNull(oRow("Email")))
                    Case 2
                      If u.OverrideNull(oRow("AssignedToProject"), 0) = 1 Then
                        .AddTo(u.OverrideNull(oRow("Email")))
                      End If
                    Case 3
                      If u.OverrideNull(oRow("OfficeKey"), 0) = lProjectOffice And u.OverrideNull(oRow("OfficeKey"), 0) > 0 Then
                        .AddTo(u.OverrideNull(oRow("Email")))
                      End If
                  End Select
                End If
              Next
            End If

            .From = sSenderEmail
            .Subject = sSubject
            .SetHTMLBody(sBody)
            .SendIndividual = True
            .SendMail()
          End With
        End If
      End If

    End Sub

    ''' <summary>
    ''' Builds the subject line and body heading. For example, status 3, not a change order, and
    ''' user name X give "This estimate  has been rejected  by X", with doubled spaces. A nonblank
    ''' override replaces the status phrase. A status outside 1 to 4 leaves only the subject and
    ''' "by".
    ''' </summary>
    Private Function FormatGreeting(ByVal lStatus As Int16, ByVal iChangeOrder As Int32, ByVal sUserName As String, Optional ByVal sOverrideGreeting As String = "") As String

      Dim sReturn As String

      If iChangeOrder = 1 Then
        sReturn = "This change order "
      Else
        sReturn = "This estimate "
      End If

      If sOverrideGreeting.Length = 0 Then
        Select Case lStatus
          Case 1
            sReturn = sReturn & " has been unapproved "
          Case 2
            sReturn = sReturn & " has been submitted for approval "
          Case 3
            sReturn = sReturn & " has been rejected "
          Case 4
            sReturn = sReturn & " has been approved "
        End Select
      Else
        sReturn = sReturn & sOverrideGreeting
      End If

      sReturn = sReturn & " by " & sUserName

      Return sReturn

    End Function
    ''' <summary>
    ''' Returns a complete HTML mail. It reads the page fields (client, campaign, project, lead,
    ''' names, approver names, total), so the caller must load them first. Text values are
    ''' HTML-encoded, and comment and description newlines become &lt;br&gt;.
    ''' </summary>
    Private Function FormatBody(ByVal lStatus As Long, ByVal sByUserName As String, ByVal sURL As String, ByVal sComments As String,
                                Optional ByVal approverKey As Long = 0, Optional ByVal sInternalSubmitComments As String = "") As String

      Dim sText As String
      Dim sType As String

      If miChangeOrder = 1 Then
        sType = "Change Order"
      Else
        sType = "Estimate"
      End If

      sText = "<html><head><STYLE>"
      sText = sText & ".formbody { BACKGROUND: #3366cc; FONT: 10px Verdana, Geneva, Arial, Helvetica, sans-serif }"
      sText = sText & ".formedit { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
      sText = sText & ".formlabel { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; PADDING-LEFT: 5px }"
      sText = sText & ".listtopborder { BACKGROUND: #3366cc; COLOR: #ffffff; FONT: bold 11px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }"
      sText = sText & ".listheader { COLOR: #ff9933; FONT: bold 12px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
      sText = sText & "</STYLE></head><body>"
      sText = sText & "<table width='610' border='0' cellspacing='0' cellpadding='1'><tr><td width='10'>&nbsp;</td><td width='600' class='formbody'>"
      sText = sText & "<table width='600' border='0' cellspacing='0' cellpadding='0'><tr>"

      sText = sText & "<td colspan='2' class='listtopborder' height='20' align='center'><b>"
      sText = sText & HttpUtility.HtmlEncode(FormatGreeting(lStatus, miChangeOrder, sByUserName))
      sText = sText & "</b></td></tr>"

      ' Client, campaign, project and lead rows are printed only when a name or key is present. A
      ' key of 0 omits that row.
      If msClientName.Length > 0 Then
        sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Client</b></td>"
        sText = sText & "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msClientName) & "</b></td></tr>"
      End If

			If mlCampaignKey > 0 Then
				sText &= "<tr><td width='140' class='formlabel' height='20'><b>Campaign Name</b></td>"
				sText &= "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msCampaignName) & "</b></td></tr>"
			End If

      If mlProjectKey > 0 Then
        sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Project</b></td>"
        sText = sText & "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msProjectNumber) & ": " & HttpUtility.HtmlEncode(msProjectName) & "</b></td></tr>"
      End If

			If mlLeadKey > 0 Then
				sText &= "<tr><td width='140' class='formlabel' height='20'><b>Opportunity Name</b></td>"
				sText &= "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msLeadSubject) & "</b></td></tr>"
			End If

      sText = sText & "<tr><td class='formlabel' height='20'><b>" & sType & "</b></td>"
      sText = sText & "<td class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msEstimateName) & "</b></td></tr>"

			If msEstDescription.Length > 0 Then
				sText &= "<tr><td width='140' class='formlabel' height='20'><b>Description</b></td>"
				sText &= "<td colspan='2' class='formlabel' height='20'>" & Replace(HttpUtility.HtmlEncode(msEstDescription), vbNewLine, "<br>") & "</td></tr>"
			End If

			' With an external approver, two rows show both names and any status suffixes.
			' Otherwise a single Approver row shows only the internal approver's name.
			If u.OverrideBlank(mlExternalApprover, 0, "") > 0 Then
				sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Internal Approver</b></td>"
				sText = sText & "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msInternalApproverName) & "</b></td></tr>"
				sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>External Approver</b></td>"
				sText = sText & "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msExternalApproverName) & "</b></td></tr>"
			Else
				sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Approver</b></td>"
        sText = sText & "<td class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msInternalApproverName) & "</b></td></tr>"
      End If

      sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Total</b></td>"
      ' Formatted with the session culture to two decimals.
      sText = sText & "<td width='460' class='formlabel' height='20'><b>" & u.FormatNumber(mcTotal, s.Culture, 2) & "</b></td></tr>"

      If msClientProjectNumber.Length > 0 Then
        sText = sText & "<tr><td width='140' class='formlabel' height='20'><b>Client Project Number</b></td>"
        sText = sText & "<td width='460' class='formlabel' height='20'><b>" & HttpUtility.HtmlEncode(msClientProjectNumber) & "</b></td></tr>"
      End If

      ' The comments and the internal submit comments each appear only when nonblank.
      If sComments.Length > 0 Then
        sText = sText & "<tr><td colspan=2 class='formlabel'><hr></td></tr>"
        sText = sText & "<td colspan='2' class='formlabel' height='20'>" & Replace(HttpUtility.HtmlEncode(sComments), vbNewLine, "<br>") & "</td></tr>"
      End If

      If sInternalSubmitComments.Length > 0 Then
        sText = sText & "<tr><td colspan=2 class='formlabel' height='20'><b>Internal Submit Comments</b></td></tr>"
        sText = sText & "<td colspan='2' class='formlabel' height='20'>" & Replace(HttpUtility.HtmlEncode(sInternalSubmitComments), vbNewLine, "<br>") & "</td></tr>"
      End If

      sText = sText & "</table></td></tr>"

      ' The id "DORLEMEX" maps to the client review id for estimates only. Change orders keep it
      ' as given.
      If sURL = "DORLEMEX" And Not miChangeOrder = 1 Then
        sURL = "client.estimates.review"
      End If

      Dim sPublicLink As String
      If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
        sPublicLink = u.BuildLink("http://localhost/wjapp/", "aid=" & sURL & "&k=" & mlEstimateKey & "&a=" & u.Encrypt(approverKey & "|" & s.CompanyKey))
      Else
        sPublicLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/", "aid=" & sURL & "&k=" & mlEstimateKey & "&a=" & u.Encrypt(approverKey & "|" & s.CompanyKey))
      End If

      ' Approve links are added only when sURL is not blank. With an approver key above zero, each
      ' link gets an "a" parameter carrying an encrypted token for that approver and company.
      ' Without one, the plain portal link is used.
      If Not sURL.Length = 0 Then
        If approverKey > 0 Then
          sText = sText & "<tr><td colspan='2' nowrap><br />"
          sText = sText & "<a href='" & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/content_portal.aspx", "ContentSource=../approval/approve_estimate.aspx&EstimateKey=" & mlEstimateKey) & "&a=" & u.getEncryptedAuthToken(approverKey, s.CompanyKey, 5) & "'>Click here to approve this " & sType & " online</a>"
          sText = sText & "</td></tr>"

          sText = sText & "<tr><td colspan='2' nowrap>Copy & paste this address into your browser if the above link does not work:<br />"
          sText = sText & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/content_portal.aspx", "ContentSource=../approval/approve_estimate.aspx&EstimateKey=" & mlEstimateKey) & "&a=" & u.getEncryptedAuthToken(approverKey, s.CompanyKey, 5)
          sText = sText & "</td></tr>"
        Else
          sText = sText & "<tr><td colspan='2' nowrap><br />"
          sText = sText & "<a href='" & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/content_portal.aspx", "ContentSource=../approval/approve_estimate.aspx&EstimateKey=" & mlEstimateKey) & "'>Click here to approve this " & sType & " online</a>"
          sText = sText & "</td></tr>"

          sText = sText & "<tr><td colspan='2' nowrap>Copy & paste this address into your browser if the above link does not work:<br />"
          sText = sText & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/content_portal.aspx", "ContentSource=../approval/approve_estimate.aspx&EstimateKey=" & mlEstimateKey)
          sText = sText & "</td></tr>"
        End If
      End If

      sText = sText & "<tr><td colspan='2' nowrap><br />"
      ' The print link is always added. Its QS value encrypts "Estimate|key|approver|company"; for
      ' example, key 15, approver 0 and company 3 encrypt "Estimate|15|0|3".
      sText = sText & "<a href='" & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "services/runreport.aspx?QS=" & u.Encrypt("Estimate|" & mlEstimateKey & "|" & approverKey & "|" & s.CompanyKey) & "'>Click here to print this " & sType & "</a>"
      sText = sText & "</td></tr>"

      sText = sText & "<tr><td colspan='2' nowrap>Copy & paste this address into your browser if the above link does not work:<br />"
      sText = sText & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "services/runreport.aspx?QS=" & u.Encrypt("Estimate|" & mlEstimateKey & "|" & approverKey & "|" & s.CompanyKey)
      sText = sText & "</td></tr>"

      sText = sText & "</table></body></html>"

      Return sText
		End Function

		''' <summary>
		''' Produces the option list for the approved-quantity dropdown. The first option has value
		''' 0, which ValidateForm treats as no choice. Blank labels are skipped, so the values can
		''' have gaps: if only Expense1 and Expense3 are set, the options are 0, 1 and 3.
		''' </summary>
		Protected Function ApprovedQtyDD() As String

			Dim sOpts As String

			sOpts = "<option value='0'></option>"

			If msExpense1.Length > 0 Then sOpts = sOpts & "<option value='1'>" & HttpUtility.HtmlEncode(msExpense1) & "</option>"
			If msExpense2.Length > 0 Then sOpts = sOpts & "<option value='2'>" & HttpUtility.HtmlEncode(msExpense2) & "</option>"
			If msExpense3.Length > 0 Then sOpts = sOpts & "<option value='3'>" & HttpUtility.HtmlEncode(msExpense3) & "</option>"
      If msExpense4.Length > 0 Then sOpts = sOpts & "<option value='4'>" & HttpUtility.HtmlEncode(msExpense4) & "</option>"
      If msExpense5.Length > 0 Then sOpts = sOpts & "<option value='5'>" & HttpUtility.HtmlEncode(msExpense5) & "</option>"
      If msExpense6.Length > 0 Then sOpts = sOpts & "<option value='6'>" & HttpUtility.HtmlEncode(msExpense6) & "</option>"

      Return sOpts

		End Function

  End Class

End Namespace
