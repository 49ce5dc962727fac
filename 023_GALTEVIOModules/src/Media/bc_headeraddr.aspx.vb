' Edits the address, delivery and instruction fields of one broadcast order and runs its workflow
' actions: approve, submit, unapprove, close, reopen, prebill, copy and print. Page_Load loads the
' record through GetData on the first request. On a postback it rebuilds state with ReadForm
' before dispatching msCommandButton to a single handler. Tabs and action links are built only
' after that handler runs, so they reflect any status, closed or billed value it just changed.
' Values written with AddField at the end are read back by ReadForm on the next postback.
Imports GALTEVIO.Framework

Namespace Media
Public Class bc_headeraddr
  Inherits ReportPage
  ''' <summary>
  ''' Read from the query string on every request; on a postback ReadForm then replaces it with the
  ''' posted hidden field.
  ''' </summary>
  Protected mlPurchaseOrderKey As Long
  Protected msAddress1 As String
  Protected msAddress2 As String
  Protected msAddress3 As String
  Protected msCity As String
  Protected msState As String
  Protected msPostalCode As String
  Protected msCountry As String
  Protected msSpecialInstructions As String
  Protected msDeliveryInstructions As String
  Protected msDeliverTo1 As String
  Protected msDeliverTo2 As String
  Protected msDeliverTo3 As String
  Protected msDeliverTo4 As String
  ''' <summary>
  ''' Compared with s.UserKey to decide whether the Approve link appears, and used by
  ''' SubmitForApproval to narrow the approver email list to one user.
  ''' </summary>
  Protected mlApprovedByKey As Long
  Protected msPurchaseOrderNumber As String
  ''' <summary>
  ''' Handlers in this page set 1 after Unapprove, 2 after SubmitForApproval and 4 after Approve;
  ''' any value below 4 makes Page_Load offer the approval actions instead of the closing and
  ''' billing ones.
  ''' </summary>
  Protected miStatus As Integer
  Protected miClosed As Integer
  Protected miPrinted As Integer
  Protected miPrintOption As Integer
  Protected miDownloaded As Integer
  ''' <summary>
  ''' Checked against s.POLimit both when the Approve link is built and again inside Approve.
  ''' </summary>
  Protected mcNetAmount As Double
  Protected mcGrossAmount As Double
  Protected mcAppliedNet As Double
  Protected miBilled As Short
  Protected msProjectNumber As String
  Protected mlAddressKey As Long
  Protected mlVendorKey As Long
  Protected miBillingDetail As Short
  Protected mlNewPurchaseOrderKey As Long
  Protected miVoucherDetail As Short
  Protected mlGLCompanyKey As Long

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    '
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    '
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' The order of steps matters: the record is loaded or posted, then the command runs, and only
  ''' then are tabs, actions and hidden fields built from the resulting state.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim lctlFormTabs As GALTEVIO.Framework.Controls.FormTabs

    InitPage("media_editbc")

    msListingPage = "bc.aspx"

    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey"), 0, "")

    If Not IsPostBack Then
      If mlPurchaseOrderKey = 0 Then
        ' A first request without a key has no order to show, so it goes back to the listing page.
        Response.Redirect(msListingPage)
      Else
        mbAddMode = False
        GetData()
      End If
    Else
      ' ReadForm must run before the Select so that each handler works on the posted values and
      ' the posted order key.
      ReadForm()
      Select Case msCommandButton
        Case "Save" : Update()
        Case "Cancel" : Cancel()
        Case "Approve" : Approve()
        Case "SubmitForApproval" : SubmitForApproval()
        Case "Reopen" : Reopen()
        Case "Close" : Close()
        Case "Unapprove" : Unapprove()
        Case "Prebill" : Prebill()
        Case "Print" : Print()
        Case "PrintTraffic" : PrintTraffic()
        Case "Copy" : CopyPO()
        ' Copies the chosen address into the address fields without saving it; the user still has
        ' to Save. The placeholder option has value 0, so it loads nothing.
        Case "ChangeAddress"
          mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0, "")
          If mlAddressKey > 0 Then
            GetAddressData()
          End If
      End Select
    End If

    lctlFormTabs = ctlFormTabs
    lctlFormTabs.Theme = mlTheme
    lctlFormTabs.CCSection = GALTEVIO.Framework.Controls.CCSection.Media
    lctlFormTabs.AddCrumb("Edit Order (" & msPurchaseOrderNumber & ")")
    lctlFormTabs.AddTab("Order Info", u.BuildLink("bc_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
    lctlFormTabs.AddSelectedTab("Address / Instructions", 80)
    lctlFormTabs.AddTab("Line Items", u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
    lctlFormTabs.AddTab("Traffic", u.BuildLink("bc_traffic.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
    lctlFormTabs.AddTab("Vendor Invoices", u.BuildLink("bc_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
    lctlFormTabs.AddTab("Client Invoices", u.BuildLink("bc_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
    ' Example: net 500, s.POLimit 1000 and ApprovedByKey equal to the current user shows Approve.
    ' If any of these fails, status 1 or 3 shows Submit for Approval, and status 2 shows neither
    ' link.
    If miStatus < 4 Then
      If mcNetAmount <= s.POLimit And mlApprovedByKey = s.UserKey Then
        lctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
      ElseIf miStatus = 1 Or miStatus = 3 Then
        lctlFormTabs.AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
      End If
    Else
      ' A closed order offers only Reopen, plus the two print actions added below for every
      ' status.
      If miClosed = 1 Then
        lctlFormTabs.AddAction("Reopen", "Submit('Reopen');", "#")
      Else
        ' Unapprove is offered only when nothing has been applied, billed or given billing detail,
        ' which matches the checks the Unapprove handler and its return codes enforce.
        If s.Right("accteditanytime") And mcAppliedNet = 0 And miBilled = 0 And miBillingDetail = 0 Then
          lctlFormTabs.AddAction("Unapprove", "Submit('Unapprove');", "#")
        End If
        If miClosed = 0 And miBillingDetail = 0 And miStatus = 4 Then
          lctlFormTabs.AddAction("Close", "Submit('Close');", "#")
        End If
        ' Prebill needs a project number on the header. Status 4 is not tested here; Prebill
        ' itself requires it.
        If s.Right("billingeditinvoice") And msProjectNumber.Length > 0 And miBilled = 0 And miBillingDetail = 0 Then
          lctlFormTabs.AddAction("Prebill Order", "Submit('Prebill');", "#")
        End If
      End If
    End If
    lctlFormTabs.AddAction("Print", "Submit('Print');", "#")
    lctlFormTabs.AddAction("Print Traffic", "Submit('PrintTraffic');", "#")

    lctlFormTabs = Nothing

    ' Once billing or voucher detail exists, or the order is closed, no save buttons are rendered,
    ' so the address can no longer be edited from this page.
    If (miBillingDetail = 0) And (miVoucherDetail = 0) And (miClosed = 0) Then
      ctlFormButtons.AddStandardButtons(True, False)
      AddSecondButton()
    End If

    ' These hidden fields carry state between postbacks; ReadForm reads each of them back by the
    ' same name.
    AddField("AddMode", mbAddMode)
    AddField("PurchaseOrderKey", mlPurchaseOrderKey)
    AddField("PurchaseOrderNumber", msPurchaseOrderNumber)
    AddField("ProjectNumber", msProjectNumber)
    AddField("Billed", miBilled)
    AddField("Status", miStatus)
    AddField("ApprovedByKey", mlApprovedByKey)
    AddField("VendorKey", mlVendorKey)
    AddField("BillingDetail", miBillingDetail)
    AddField("PrintOption", miPrintOption)

  End Sub

  ''' <summary>
  ''' Copies the order for the current user. A non-negative return redirects to the header page of
  ''' the new key, -1 adds an error, and any other negative return adds no message.
  ''' </summary>
  Private Sub CopyPO()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , mlPurchaseOrderKey)
    d.AddParameter("@CreatedByKey", SqlDbType.Int, , s.UserKey)
    d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, s.UserName)
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptPurchaseOrderCopy")
    ' When d.ErrorCount is above zero nothing further happens and the page simply re-renders.
    If d.ErrorCount = 0 Then
      If d.ReturnValue >= 0 Then
        mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")
        Response.Redirect(u.BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey))
      Else
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("This PO did not copy, there may be a problenm with the data")
        End Select
        mbAddMode = False
      End If

    End If
  End Sub

  ''' <summary>
  ''' Rebuilds page state from the post. Edited inputs and hidden fields share one naming scheme
  ''' with AddField and GetData.
  ''' </summary>
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlPurchaseOrderKey = u.OverrideBlank(Request.Form("PurchaseOrderKey"), 0, "")
    ' Defaults to 1, the same default GetData applies when the record has no print option.
    miPrintOption = CInt(u.OverrideBlank(Request.Form("PrintOption"), 1, ""))

    msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
    msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
    msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
    msCity = u.OverrideBlank(Request.Form("City"), "")
    msState = u.OverrideBlank(Request.Form("State"), "")
    msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
    msCountry = u.OverrideBlank(Request.Form("Country"), "")
    msSpecialInstructions = u.OverrideBlank(Request.Form("SpecialInstructions"), "")
    msDeliveryInstructions = u.OverrideBlank(Request.Form("DeliveryInstructions"), "")
    msDeliverTo1 = u.OverrideBlank(Request.Form("DeliverTo1"), "")
    msDeliverTo2 = u.OverrideBlank(Request.Form("DeliverTo2"), "")
    msDeliverTo3 = u.OverrideBlank(Request.Form("DeliverTo3"), "")
    msDeliverTo4 = u.OverrideBlank(Request.Form("DeliverTo4"), "")
    msPurchaseOrderNumber = u.OverrideBlank(Request.Form("PurchaseOrderNumber"), "")
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"), "")
    miBilled = CShort(u.OverrideBlank(Request.Form("Billed"), 0, ""))
    miStatus = CInt(u.OverrideBlank(Request.Form("Status"), 0, ""))
    mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
    mlVendorKey = u.OverrideBlank(Request.Form("VendorKey"), 0, "")
    miBillingDetail = u.OverrideBlank(Request.Form("BillingDetail"), 0, "")
    miBillingDetail = u.OverrideBlank(Request.Form("BillingDetail"), 0, "")
  End Sub

  ''' <summary>
  ''' Does no field checks of its own; it returns False only when earlier steps have already added
  ''' errors, which blocks Update.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Discards the posted edits by reloading every field from the stored order.
  ''' </summary>
  Private Sub Cancel()
    GetData()
  End Sub

  ''' <summary>
  ''' Loads every field from sptPurchaseOrderGet. A key with no row sends the user to the listing,
  ''' so later code can assume a loaded order.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , mlPurchaseOrderKey)

    row = d.ExecuteDataRow("sptPurchaseOrderGet")

    If d.Populated Then
      mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
      msAddress1 = u.OverrideNull(row("Address1"), "")
      msAddress2 = u.OverrideNull(row("Address2"), "")
      msAddress3 = u.OverrideNull(row("Address3"), "")
      msCity = u.OverrideNull(row("City"), "")
      msState = u.OverrideNull(row("State"), "")
      msPostalCode = u.OverrideNull(row("PostalCode"), "")
      msCountry = u.OverrideNull(row("Country"), "")
      msSpecialInstructions = u.OverrideNull(row("SpecialInstructions"), "")
      msDeliveryInstructions = u.OverrideNull(row("DeliveryInstructions"), "")
      msDeliverTo1 = u.OverrideNull(row("DeliverTo1"), "")
      msDeliverTo2 = u.OverrideNull(row("DeliverTo2"), "")
      msDeliverTo3 = u.OverrideNull(row("DeliverTo3"), "")
      msDeliverTo4 = u.OverrideNull(row("DeliverTo4"), "")
      msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
      mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
      msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
      mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
      miStatus = u.OverrideNull(row("Status"), 0)
      miClosed = u.OverrideNull(row("Closed"), 0)
      miPrinted = u.OverrideNull(row("Printed"), 0)
      miPrintOption = u.OverrideBlank(row("PrintOption"), 1, "")
      miDownloaded = u.OverrideNull(row("Downloaded"), 0)
      miBilled = u.OverrideNull(row("Billed"), 0)
      ' The stored TotalCost, BillableCost and AppliedCost become the net, gross and applied
      ' amounts that drive the Approve, Unapprove and button rules.
      mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
      mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
      mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
      miBillingDetail = u.OverrideNull(row("BillingDetail"), 0)
      miVoucherDetail = u.OverrideNull(row("VoucherDetail"), 0)
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
    Else
      Response.Redirect(msListingPage)
    End If
  End Sub

  ''' <summary>
  ''' Saves only the address, instruction and deliver-to fields together with the user key. Status,
  ''' amounts and billing flags are never written from here.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1))
      d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2))
      d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3))
      d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity))
      d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState))
      d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode))
      d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry))
      d.AddParameter("@DeliveryInstructions", SqlDbType.VarChar, 1000, u.DBValue(msDeliveryInstructions))
      d.AddParameter("@SpecialInstructions", u.DBValue(msSpecialInstructions))
      d.AddParameter("@DeliverTo1", SqlDbType.VarChar, 100, u.DBValue(msDeliverTo1))
      d.AddParameter("@DeliverTo2", SqlDbType.VarChar, 100, u.DBValue(msDeliverTo2))
      d.AddParameter("@DeliverTo3", SqlDbType.VarChar, 100, u.DBValue(msDeliverTo3))
      d.AddParameter("@DeliverTo4", SqlDbType.VarChar, 100, u.DBValue(msDeliverTo4))
      d.AddParameter("@LastUpdateBy", SqlDbType.Int, , u.DBValue(s.UserKey))
      d.ExecNonQuery("sptPurchaseOrderAddressUpdate")
      If d.ReturnValue >= 0 Then
        mbAddMode = False
        ctlFormButtons.Updated()
        ' Reloads after a successful save so the page shows what was stored, including the fields
        ' ReadForm does not post.
        GetData()
      Else
        Select Case d.ReturnValue
          Case -1
            ' Only -1 has a message; other negative returns leave the page without an error.
            u.ErrorAdd("This value could not be updated")
        End Select
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the options for the copy-address list from the vendor's addresses, strips the
  ''' "[Company]/" prefix from each entry and puts a value-0 placeholder first.
  ''' </summary>
  Protected Function AddressDD() As String
    Dim lsAddressDD As String

    lsAddressDD = f.GetAddressDD(-999, mlVendorKey, "", "")
    lsAddressDD = u.Replace(lsAddressDD, "[Company]/", "")

    Return "<option value='0'>Select an Address to Copy</option>" & lsAddressDD
  End Function

  ''' <summary>
  ''' Overwrites only the seven address fields; deliver-to lines and instructions keep their posted
  ''' values. If no address row is found, nothing changes.
  ''' </summary>
  Private Sub GetAddressData()

    d.RemoveParameters()
    d.AddParameter("@AddressKey", SqlDbType.Int, , mlAddressKey)

    row = d.ExecuteDataRow("sptAddressGet")

    If d.Populated Then
      msAddress1 = u.OverrideNull(row("Address1"), "")
      msAddress2 = u.OverrideNull(row("Address2"), "")
      msAddress3 = u.OverrideNull(row("Address3"), "")
      msCity = u.OverrideNull(row("City"), "")
      msState = u.OverrideNull(row("State"), "")
      msPostalCode = u.OverrideNull(row("PostalCode"), "")
      msCountry = u.OverrideNull(row("Country"), "")
    End If

  End Sub

  Private Sub Prebill()
    ' Uses the posted Status, Billed and ProjectNumber values, so these checks run server-side no
    ' matter which links were shown.
    If s.Right("billingeditinvoice") And miStatus = 4 And msProjectNumber.Length > 0 And miBilled = 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , mlPurchaseOrderKey)
      d.AddParameter("@UserKey", SqlDbType.Int, , s.UserKey)
      d.ExecNonQuery("sptPurchaseOrderPrebill")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -4 : u.ErrorAdd("All line items have either been billed or have vendor invoices applied")
          Case -3 : u.ErrorAdd("There is no project number specified on the header of the order")
          Case -2 : u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected project on the header of the order")
          Case -1 : u.ErrorAdd("Some of the projects to be billed have been closed")
          ' Any other negative code is shown together with the number so it can be traced.
          Case Else : u.ErrorAdd("The system was not able to create the invoice. " & d.ReturnValue)
        End Select
      Else
        f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Prebilled", , "Broadcast Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber)
        ' A non-negative return is taken as the new invoice key and opened in the billing invoice
        ' page.
        Response.Redirect(u.BuildLink("../billing/invoice_header.aspx", "InvoiceKey=" & d.ReturnValue))
      End If

    End If

  End Sub

  ''' <summary>
  ''' Sets status 4 with the current user as approver, logs the event and then emails the order's
  ''' creator when that creator is someone else.
  ''' </summary>
  Private Sub Approve()
    If mcNetAmount <= s.POLimit Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 0, 4)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, , s.UserKey)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      miStatus = 4

      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      ' The order is read again only to find CreatedByKey, which this page does not keep in a
      ' field.
      Dim lrowOrder As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

      f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Approved", , "Broadcast Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber)

      ' Example: creator 12 and current user 12 sends no mail; creator 0 or a missing value also
      ' sends none.
      If u.OverrideNull(lrowOrder("CreatedByKey"), 0) > 0 And u.OverrideNull(lrowOrder("CreatedByKey"), 0) <> s.UserKey Then
        Dim lrowCallUser As DataRow = f.GetUserRow(CType(lrowOrder("CreatedByKey"), Long))
        If Not IsNothing(lrowCallUser) Then
          If u.OverrideNull(lrowCallUser("Email")).Length > 0 Then
            Dim lSMTP As New SMTP(s)
            ' The mail body comes from email_bc.aspx with Action=2. Mail is sent only when that
            ' call returns True.
            If lSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
              lSMTP.AddTo(lrowCallUser("Email"))
              lSMTP.Subject = "Your Broadcast Order has been approved"
              ' Uses the current user's email as sender, falling back to the system address when
              ' that is blank.
              lSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
              lSMTP.SendMail()
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets status 2 and clears the approver before any mail is sent, so the status change does not
  ''' depend on whether the email succeeds.
  ''' </summary>
  Private Sub SubmitForApproval()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@Status", SqlDbType.SmallInt, 0, 2)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, , DBNull.Value)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    miStatus = 2

    Dim lSMTP As New SMTP(s)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 2)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
    ' The approver list depends on the company, the order's net amount and its GL company.
    Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
    ' Example: ApprovedByKey 17 leaves only the row for user 17; a key of 0 keeps every approver
    ' returned, and each one becomes a recipient.
    If mlApprovedByKey > 0 Then
      dv.RowFilter = "UserKey = " & mlApprovedByKey
    End If

    ' Action=1 in the body link sets it apart from the approval notice that uses Action=2.
    If lSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
      For Each drv As DataRowView In dv
        lSMTP.AddTo(u.OverrideNull(drv("Email")), u.OverrideNull(drv("UserName")))
      Next
      lSMTP.Subject = "A Broadcast Order has been sent to you for review"
      lSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
      lSMTP.SendMail()
    End If
  End Sub

  ''' <summary>
  ''' Runs only when no cost has been applied. On success it logs the change and sets status 1, so
  ''' the action list built afterwards offers Submit for Approval again.
  ''' </summary>
  Private Sub Unapprove()
    If mcAppliedNet = 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 0, 1)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, , DBNull.Value)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -2
            u.ErrorAdd("The PO could not be unapproved because it has vendor invoices applied to it")
          Case -1
            ' Returns -2 and -1 map to applied vendor invoices and prebilling. Other negative
            ' codes add no message and leave the status unchanged.
            u.ErrorAdd("The PO could not be unapproved because it has already been prebilled")
        End Select
      Else
        f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Unapproved", , "Broadcast Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber)
        miStatus = 1
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clears the closed flag and logs it. miClosed is reset so Page_Load shows the open-order
  ''' actions and buttons in this same response.
  ''' </summary>
  Private Sub Reopen()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@Closed", SqlDbType.TinyInt, 0, 0)
    d.AddParameter("@UserKey", SqlDbType.Int, , s.UserKey)
    d.ExecNonQuery("sptPurchaseOrderChangeClose")
    miClosed = 0

    f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Reopened", , "Broadcast Order " & msPurchaseOrderNumber & " was reopened", msPurchaseOrderNumber)

  End Sub

  Private Sub Close()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@UserKey", SqlDbType.Int, , s.UserKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderClose")
    miClosed = 1

    f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Closed", , "Broadcast Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber)

    ' A positive voucher key opens that voucher through a client script, but only for users with
    ' the purch_editvoucher right.
    Dim llNoChargeVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
    If llNoChargeVoucherKey > 0 And s.Right("purch_editvoucher") Then
      AddScript("voucher_open", "VoucherOpen(" & llNoChargeVoucherKey & ");")
    End If
  End Sub

  ''' <summary>
  ''' Prints this single order with the posted print option.
  ''' </summary>
  Private Sub Print()
    AddParam("PurchaseOrderKeys", mlPurchaseOrderKey)
    AddParam("PrintOption", miPrintOption)
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder)
  End Sub

  ''' <summary>
  ''' Runs the traffic report for this order key.
  ''' </summary>
  Private Sub PrintTraffic()
    AddParam("PurchaseOrderKey", mlPurchaseOrderKey)
    RunReport("rptBOTraffic")
  End Sub

End Class
End Namespace
