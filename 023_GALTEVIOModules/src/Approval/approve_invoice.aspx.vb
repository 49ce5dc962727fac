' Shows one invoice for approval and lets the user approve, reject or print it. On every request
' Page_Load reads InvoiceKey from the query string, then loads the invoice header, its template's
' user-defined labels and its line tree. On a postback it then dispatches the submitted command.
' GetData must run first because it sets mlInvoiceTemplateKey, which GetTemplateInfo reads, and
' mlInvoiceLayoutKey, which Print reads. Approve and Reject write a status code (4 or 3) with the
' posted comments, re-read the invoice, may email its creator and log an event. FormatSubject and
' FormatAmount render grid cells from the line view that GetList binds.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

Namespace Approval
Public Class approve_invoice
  Inherits GALTEVIO.Framework.ReportPage

  ''' <summary>
  ''' Starts as the query-string key (0 when absent), then is overwritten by the key in the loaded
  ''' invoice row.
  ''' </summary>
  Protected mlInvoiceKey As Long
  Protected mlCompanyKey As Long
  Protected mlClientKey As Long
  Protected msContactName As String
  Protected mlBillingContactKey As Long
  Protected msInvoiceNumber As String
  ''' <summary>
  ''' The invoice dates are kept as strings, so they hold the text form of the loaded values rather
  ''' than typed dates.
  ''' </summary>
  Protected mdteInvoiceDate As String
  Protected mdteDueDate As String
  Protected mdtePostingDate As String
  Protected mlTermsKey As Long
  Protected mlARAccountKey As Long
  Protected mlClassKey As Long
  Protected msClassID As String
  Protected mlProjectKey As Long
  Protected msProjectNumber As String
  Protected msProjectName As String
  Protected mcRetainerAmount As Double
  Protected mcWriteoffAmount As Double
  Protected mcDiscountAmount As Double
  Protected mcSalesTaxAmount As Double
  Protected mcTotalNonTaxAmount As Double
  Protected mcInvoiceTotalAmount As Double
  Protected mcAmountReceived As Double
  ''' <summary>
  ''' Status code 1 to 4, mapped to display text by the parameterless StatusName.
  ''' </summary>
  Protected miInvoiceStatus As Long
  Protected msHeaderComment As String
  Protected mlSalesTaxKey As Long
  Protected mdteApprovedDate As String
  Protected mlApprovedByKey As Long
  ''' <summary>
  ''' Loaded HTML-encoded by GetData, then replaced on postback by the raw posted Comments value
  ''' before Approve or Reject use it.
  ''' </summary>
  Protected msApprovalComments As String
  Protected miPosted As Long
  Protected miDownloaded As Short
  Protected mlInvoiceTemplateKey As Long
  Protected mlInvoiceLayoutKey As Long
  Protected msUserDefined1 As String
  Protected msUserDefined2 As String
  Protected msUserDefined3 As String
  Protected msUserDefined4 As String
  Protected msUserDefined5 As String
  Protected msUserDefined6 As String
  Protected msUserDefined7 As String
  Protected msUserDefined8 As String
  Protected msUserDefined9 As String
  Protected msUserDefined10 As String
  Protected miPaid As Long
  Protected miWIPPost As Long
  Protected miAdvanceBill As Short
  Protected miPrinted As Short
  Protected miUseDetail As Short
  Protected msARAccountNumber As String
  Protected msARAccountName As String
  Protected msTerms As String
  Protected msClientName As String
  Protected msClientID As String
  Protected msClassName As String
  Protected miRecurring As Short
  Protected mlRecurringParentKey As Long
  ''' <summary>
  ''' Filled from the invoice template in GetTemplateInfo; they stay Nothing when the template
  ''' lookup returns no row.
  ''' </summary>
  Protected msLabelUserDefined1 As String
  Protected msLabelUserDefined2 As String
  Protected msLabelUserDefined3 As String
  Protected msLabelUserDefined4 As String
  Protected msLabelUserDefined5 As String
  Protected msLabelUserDefined6 As String
  Protected msLabelUserDefined7 As String
  Protected msLabelUserDefined8 As String
  Protected msLabelUserDefined9 As String
  Protected msLabelUserDefined10 As String
  Protected mbCanGenerate As Boolean
  Protected Account As HtmlControls.HtmlTableRow
  Protected ClassID As HtmlControls.HtmlTableRow
  Protected mbLocked As Boolean
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected tblDetail As HtmlControls.HtmlTable
  Protected msComments As String
  ''' <summary>
  ''' Together with a positive mlInvoiceLayoutKey, this decides which report Print runs.
  ''' </summary>
  Protected mbHasNewLayoutDesign As Boolean

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()

  End Sub

#End Region


''' <summary>
''' Runs the loads on every request, including postbacks, so the command handlers below work from
''' freshly read invoice data.
''' </summary>
Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

  UsingCalendar = False
  InitPage("", "")
  msListingPage = "approval_list.aspx"

  ' This company key is provisional; GetData replaces it with the invoice's own CompanyKey when
  ' the row is found.
  mlCompanyKey = s.CompanyKey

  mbHasNewLayoutDesign = hasLab("NewLayoutDesign")
  ' A missing or blank InvoiceKey becomes 0.
  mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey", False), 0, "")
  ' Order is required: GetTemplateInfo needs the template key that GetData sets.
  GetData()
  GetTemplateInfo()
  GetList()

   If IsPostBack Then

    GetButton("Save", "CommandButton")
    ' This raw form text, not the encoded database value, is what gets stored with the new status
    ' and written into the log message.
    msApprovalComments = u.OverrideBlank(Request.Form.Item("Comments"))

    Select Case msCommandButton

      Case "Approve"
        ' The window is closed by script after approving, so the user does not stay on the
        ' acted-upon invoice.
        Approve()
        CloseForm()

      Case "Reject"
        Reject()
        CloseForm()

      ' Print leaves the window open; it is triggered by the Submit('Print') action added to the
      ' tabs below.
      Case "Print"
        Print()

    End Select

  End If

  With ctlFormTabs

    .Theme = mlTheme

    ' Client and vendor logins get the client section of the tabs; all others get the staff
    ' section.
    If s.ClientVendorLogin Then
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
    Else
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
    End If

    .AddCrumb("View Invoice", "")

    .AddAction("Print", "Submit('Print');", "#")

  End With

  ' The buttons are added on every request; StatusMsg shows the text that Approve or Reject set in
  ' msStatus during this postback.
  With ctlFormButtons

    .AddButton(" Approve ")
    .AddButton(" Reject ")
    .StatusMsg = msStatus

  End With

  AddSecondButton()
  AddField("InvoiceKey", mlInvoiceKey)
  ' Hidden fields echo the invoice and layout keys into the form.
  AddField("LayoutKey", mlInvoiceLayoutKey)

End Sub

Private Sub CloseForm()
  AddScript("WindowClose", "window.close();")
End Sub

''' <summary>
''' Reads the template named by mlInvoiceTemplateKey, so it must run after GetData; with key 0 or no
''' match the labels are left unset.
''' </summary>
Private Sub GetTemplateInfo()

  Dim row As DataRow

  d.RemoveParameters(False)
  d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
  row = d.ExecuteDataRow("sptInvoiceTemplateGet")

  If d.Populated Then

    msLabelUserDefined1 = u.OverrideNull(row("LabelUserDefined1"))
    msLabelUserDefined2 = u.OverrideNull(row("LabelUserDefined2"))
    msLabelUserDefined3 = u.OverrideNull(row("LabelUserDefined3"))
    msLabelUserDefined4 = u.OverrideNull(row("LabelUserDefined4"))
    msLabelUserDefined5 = u.OverrideNull(row("LabelUserDefined5"))
    msLabelUserDefined6 = u.OverrideNull(row("LabelUserDefined6"))
    msLabelUserDefined7 = u.OverrideNull(row("LabelUserDefined7"))
    msLabelUserDefined8 = u.OverrideNull(row("LabelUserDefined8"))
    msLabelUserDefined9 = u.OverrideNull(row("LabelUserDefined9"))
    msLabelUserDefined10 = u.OverrideNull(row("LabelUserDefined10"))

  End If

End Sub

''' <summary>
''' When no row comes back, msErrors receives the error HTML and every field keeps its default.
''' </summary>
Private Sub GetData()

  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  row = d.ExecuteDataRow("sptInvoiceGet")

  If d.Populated Then

    mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
    mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
    mlClientKey = u.OverrideNull(row("ClientKey"), 0)
    msClientID = u.OverrideNull(row("ClientID"))
    msContactName = u.OverrideNull(row("ContactName"))
    miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0)
    msInvoiceNumber = Server.HtmlEncode(Trim(u.OverrideNull(row("InvoiceNumber")))) ' In case of a DB many control character, trim the string
    mdteInvoiceDate = u.OverrideNull(row("InvoiceDate"))
    mdteDueDate = u.OverrideNull(row("DueDate"))
    mdtePostingDate = u.OverrideNull(row("PostingDate"))
    mlTermsKey = u.OverrideNull(row("TermsKey"), 0)
    msARAccountNumber = u.OverrideNull(row("ARAccountNumber"))
    msClassID = u.OverrideNull(row("ClassID"))
    msProjectNumber = u.OverrideNull(row("ProjectNumber"))
    msProjectName = u.OverrideNull(row("ProjectName"))
    mcRetainerAmount = u.OverrideNull(row("RetainerAmount"), 0, 2)
    mcWriteoffAmount = u.OverrideNull(row("WriteoffAmount"), 0, 2)
    mcDiscountAmount = u.OverrideNull(row("DiscountAmount"), 0, 2)
    mcSalesTaxAmount = u.OverrideNull(row("SalesTaxAmount"), 0, 2)
    mcTotalNonTaxAmount = u.OverrideNull(row("TotalNonTaxAmount"), 0, 2)
    mcInvoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0, 2)
    mcAmountReceived = u.OverrideNull(row("AmountReceived"), 0, 2)
    ' Free-text fields are trimmed and HTML-encoded before they are stored. ClientName below is
    ' encoded but not trimmed.
    msHeaderComment = Server.HtmlEncode(Trim(u.OverrideNull(row("HeaderComment"))))
    mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
    miInvoiceStatus = u.OverrideNull(row("InvoiceStatus"), 0)
    mdteApprovedDate = u.OverrideNull(row("ApprovedDate"))
    mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
    msApprovalComments = Server.HtmlEncode(Trim(u.OverrideNull(row("ApprovalComments"))))
    miPosted = u.OverrideNull(row("Posted"), 0)
    miDownloaded = u.OverrideNull(row("Downloaded"), 0)
    miPrinted = u.OverrideNull(row("Printed"), 0)
    mlInvoiceTemplateKey = u.OverrideNull(row("InvoiceTemplateKey"), 0)
    mlInvoiceLayoutKey = u.OverrideNull(row("LayoutKey"), 0)
    msUserDefined1 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined1"))))
    msUserDefined2 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined2"))))
    msUserDefined3 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined3"))))
    msUserDefined4 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined4"))))
    msUserDefined5 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined5"))))
    msUserDefined6 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined6"))))
    msUserDefined7 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined7"))))
    msUserDefined8 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined8"))))
    msUserDefined9 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined9"))))
    msUserDefined10 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined10"))))
    msClientName = Server.HtmlEncode(u.OverrideNull(row("ClientName")))
    miPaid = u.OverrideNull(row("Paid"), 0)
    miWIPPost = u.OverrideNull(row("WIPPost"), 0)
    mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
    miUseDetail = u.OverrideNull(row("UseDetail"), 0)

  Else
    msErrors = d.ErrorsHTML()
  End If

End Sub


''' <summary>
''' Status 4 is requested. A return value of -10 or lower carries an error code that
''' getApprovalErrorMsg translates.
''' </summary>
Private Sub Approve()
  Dim errors As String
  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  d.AddParameter("@Status", 4, 0, 0)
  d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
  d.ExecNonQuery("sptInvoiceChangeStatus")

  ' The message is set before the outcome is known; on error it is replaced by the re-read status
  ' name.
  msStatus = "(Approved)"

  errors = ""
  ' Example: a return value of -13 becomes -13 + 10 = -3, the advance-billing sales limit message.
  ' A return value of exactly -10 maps to 0, gives an empty message, and is handled as a success.
  If d.ReturnValue <= -10 Then
    errors = getApprovalErrorMsg(d.ReturnValue, -10)
    AppendError(errors)

  End If

  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  ' The invoice is re-read so both the error path and the log use the post-update values.
  Dim InvRow As DataRow = d.ExecuteDataRow("sptInvoiceGet")

  If (d.Populated) Then
    Dim iInvoiceStatus As Long = u.OverrideNull(InvRow("InvoiceStatus"), 0)

    If (errors.Length > 0) Then
      msStatus = "(" + StatusName(iInvoiceStatus) + ")"
    Else
      Dim sInvoiceNumber As String = ""
      Dim sClientID As String = ""
      Dim sLogMessage As String = ""
      Dim lCreatedByKey As Long = 0
      Dim lProjectKey As Long = 0
      If Not IsNothing(InvRow) Then
        sInvoiceNumber = u.OverrideNull(InvRow("InvoiceNumber")).Trim
        sClientID = u.OverrideNull(InvRow("ClientID"))
        lProjectKey = u.OverrideNull(InvRow("ProjectKey"), 0)

        ' The notification preference must equal 1; a blank preference becomes 0 and no email is
        ' sent.
        If u.OverrideBlank(f.GetPreference(s.CompanyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then
          lCreatedByKey = u.OverrideNull(InvRow("CreatedByKey"), 0)
          ' Action type 2 selects the approved subject line and is passed on to the email body
          ' page.
          sendClientInvoiceEmail(mlInvoiceKey, lCreatedByKey, 2, s, sInvoiceNumber)
        End If

      End If
      If Me.msApprovalComments.Length > 0 Then
        sLogMessage = "Invoice " + sInvoiceNumber + " was approved with this comment: " + Me.msApprovalComments.Trim
      Else
        sLogMessage = "Invoice " + sInvoiceNumber + " was approved"
      End If
      ' The event is logged only on the success path, with the trimmed comment included when one
      ' was entered.
      f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Approved", lProjectKey, sLogMessage, sInvoiceNumber, sClientID, 0)
    End If
  End If


End Sub

''' <summary>
''' Status 3 is requested. Unlike Approve, the return value is not examined, so the message is
''' always (Rejected) and the event is always logged.
''' </summary>
Private Sub Reject()
  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  d.AddParameter("@Status", 3, 0, 0)
  d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
  d.ExecNonQuery("sptInvoiceChangeStatus")

  msStatus = "(Rejected)"

  Dim sInvoiceNumber As String = ""
  Dim sClientID As String = ""
  Dim lProjectKey As Long = 0
  Dim sLogMessage As String = ""

  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  Dim InvRow As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
  If Not IsNothing(InvRow) Then
    sInvoiceNumber = u.OverrideNull(InvRow("InvoiceNumber"), "").Trim
    sClientID = u.OverrideNull(InvRow("ClientID"), "")
    lProjectKey = u.OverrideNull(InvRow("ProjectKey"), 0)

    If u.OverrideBlank(f.GetPreference(s.CompanyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then
      ' The invoice creator is the email recipient; action type 3 selects the rejected subject.
      Dim lCreatedByKey As Long = u.OverrideBlank(InvRow("CreatedByKey"), 0, "")
      sendClientInvoiceEmail(mlInvoiceKey, lCreatedByKey, 3, s, sInvoiceNumber)
    End If

  End If
  If Me.msApprovalComments.Length > 0 Then
    sLogMessage = "Invoice " + sInvoiceNumber + " was rejected with this comment: " + Me.msApprovalComments.Trim
  Else
    sLogMessage = "Invoice " + sInvoiceNumber + " was rejected"
  End If
  f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Rejected", lProjectKey, sLogMessage, sInvoiceNumber, sClientID, 0)
End Sub

''' <summary>
''' Sends to the user identified by createdByKey, from the current session user's address. Nothing
''' is sent when the recipient has no email or shares the sender's address. Nothing is sent either
''' when GetBodyFromPage returns False. For any actionType other than 2 or 3 the subject starts
''' empty.
''' </summary>
Public Sub sendClientInvoiceEmail(ByVal invoiceKey As Integer, ByVal createdByKey As Long, ByVal actionType As Integer, ByRef s As GALTEVIO.Framework.DBSession, Optional ByVal invoiceNumber As String = "")

  Dim sApproverEmail, sCreatedByUserEmail, sSubject As String
  Dim rowApprover, rowCreatedByUser As System.Data.DataRow

  sApproverEmail = String.Empty
  sCreatedByUserEmail = String.Empty
  sSubject = String.Empty

  rowApprover = f.GetUserRow(createdByKey)
  If Not IsNothing(rowApprover) Then sApproverEmail = u.OverrideNull(rowApprover("Email"), "")
  rowCreatedByUser = f.GetUserRow(s.UserKey)
  If Not IsNothing(rowCreatedByUser) Then sCreatedByUserEmail = u.OverrideNull(rowCreatedByUser("Email"), "")

  If (actionType = 2) Then
    sSubject = "A client invoice has been approved"
  ElseIf (actionType = 3) Then
    sSubject = "A client invoice has been rejected"
  End If

  ' Example: approving invoice INV-100 gives "A client invoice has been approved (INV-100)".
  If (invoiceNumber.Length > 0) Then
    sSubject = sSubject + " (" + invoiceNumber + ")"
  End If

  Dim elSMTP As New GALTEVIO.Framework.SMTP(s.CompanyKey)
  If sApproverEmail.Length > 0 Then
    If Not (sApproverEmail = sCreatedByUserEmail) Then
      With elSMTP
        ' The body is taken from email_invoice.aspx with the user, invoice, company and action in
        ' its query string, so that page can word the message for approval or rejection.
        If .GetBodyFromPage(s.CompanyKey, "billing", u.BuildLink("email_invoice.aspx", "UserKey=" & s.UserKey & "&InvoiceKey=" & invoiceKey & "&CompanyKey=" & s.CompanyKey & "&Action=" & actionType, False), False, True) Then
          .Subject = sSubject
          .AddTo(sApproverEmail, "")
          .From = (sCreatedByUserEmail)
          .SendMail("", "", 0)
        End If
      End With
    End If
  End If
End Sub

''' <summary>
''' The offset is made positive first, so -10 and 10 behave alike. The code is then shifted back
''' into the range -1 to -5.
''' </summary>
Private Function getApprovalErrorMsg(ByVal errorNumber As Integer, ByVal errorOffset As Integer) As String
  Dim errorMsg As String = ""

  If (errorOffset < 0) Then
    errorOffset = (-1 * errorOffset)
  End If

  Dim num As Integer = errorNumber + errorOffset
  Select Case num

    Case -1 : errorMsg = "The invoice is over applied."
    Case -2 : errorMsg = "the advance billing application causes one of the invoices to be over applied"
    Case -3 : errorMsg = "You cannot apply more than the total SALES amount of an advance billing"
    Case -4 : errorMsg = "A credit invoice cannot be >= 0"
    Case -5 : errorMsg = "This invoice cannot be < 0 because it has been applied to a credit invoice"
    ' Any other shifted code gives an empty string, which Approve treats as no error.
    Case Else
  End Select

  Return errorMsg
End Function

''' <summary>
''' The designer report takes a single invoiceKey parameter; the standard report takes InvoiceKeys.
''' Each parameter name must match its report.
''' </summary>
Private Sub Print()

  If (mbHasNewLayoutDesign And mlInvoiceLayoutKey > 0) Then
    AddParam("invoiceKey", mlInvoiceKey)
    RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Invoice, True, Nothing)
  Else
    AddParam("InvoiceKeys", mlInvoiceKey)
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True, Nothing)
  End If
End Sub

''' <summary>
''' Uses the status loaded by GetData; codes outside 1 to 4 return Nothing.
''' </summary>
Function StatusName() As String

  Select Case miInvoiceStatus
    Case 1
      StatusName = "Not Sent For Approval"
    Case 2
      StatusName = "Sent for Approval"
    Case 3
      StatusName = "Rejected"
    Case 4
      StatusName = "Approved"
  End Select

End Function

''' <summary>
''' Approve calls this form with the status re-read after the update, not the value loaded at page
''' start.
''' </summary>
Function StatusName(ByVal iInvoiceStatus As Integer) As String
  Select Case iInvoiceStatus
    Case 1
      StatusName = "Not Sent For Approval"
    Case 2
      StatusName = "Sent for Approval"
    Case 3
      StatusName = "Rejected"
    Case 4
      StatusName = "Approved"
  End Select
End Function

''' <summary>
''' When no lines come back, the detail table is hidden and the grid is not bound.
''' </summary>
Private Function GetList()
  Dim view As DataView

  d.RemoveParameters(False)
  d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
  view = d.ExecuteDataView("sptInvoiceLineGetTree")

  tblDetail.Visible = d.Populated
  If d.Populated Then

    ' Adds RollupTotal to the view from the parent/child line keys and TotalAmount; FormatAmount
    ' reads it for LineType 1 rows.
    Call u.RollupValues(view, "InvoiceLineKey", "ParentLineKey", "TotalAmount", "RollupTotal")

    PageList.Theme = mlTheme
    PageList.s = s

    ' Client and vendor logins do not get the acct grid item.
    If s.ClientVendorLogin Then PageList.RemoveItem("acct")

    PageList.DataSource = view
    PageList.DataBind()

  End If
End Function

''' <summary>
''' Indents 10 pixels per LineLevel, so a level-2 line sits at 20px. LineType 1 lines are bold, and
''' the subject is HTML-encoded.
''' </summary>
Protected Function FormatSubject(ByVal row As DataRowView) As String

  If row("LineType") = 1 Then
    Return "<div style=""font-weight:bold; margin-left:" & (10 * u.OverrideNull(row("LineLevel"), 0)) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
  Else
    Return "<div style=""margin-left:" & (10 * u.OverrideNull(row("LineLevel"), 0)) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
  End If

End Function

''' <summary>
''' LineType 1 rows show their bold RollupTotal, or a non-breaking space when it is zero. Other rows
''' show TotalAmount, both at two decimals in the session culture.
''' </summary>
Protected Function FormatAmount(ByVal row As DataRowView) As String
  Dim sStart As String = ""

  If row("LineType") = 1 Then
    If row("RollupTotal") <> 0 Then
      Return "<b>" & u.FormatCurrency(row("RollupTotal"), s.Culture, 2) & "</b>"
    Else
      Return "&nbsp;"
    End If
  Else
    Return u.FormatCurrency(row("TotalAmount"), s.Culture, 2)
  End If

End Function

End Class
End Namespace
