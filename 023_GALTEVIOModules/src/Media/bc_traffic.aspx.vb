' Edits the traffic entries of one purchase order (ISCI code, show percentage, date range and
' comments) and lists all of them under the form. Page_Load first loads the order header. On the
' first request it either clears the form or loads one entry by PurchaseOrderTrafficKey. On
' postback, ReadForm rebuilds state from the posted fields and msCommandButton chooses Save, New,
' Cancel, Delete, Print or PrintTraffic. Add mode, both keys, the order number and LinkID make the
' round trip through hidden fields written at the end of Page_Load, and successful Insert, Update
' and Delete calls stamp the parent order's LastUpdateBy.
Namespace Media
Public Class bc_traffic
  Inherits GALTEVIO.Framework.ReportPage

  Protected mlPurchaseOrderTrafficKey As Long
  Protected mlPurchaseOrderKey As Long
  Protected msLinkID As String
  Protected msISCICode As String
  Protected mdShowPercent As Double
  Protected mdteStartDate As String
  Protected mdteEndDate As String
  Protected msComments As String
  Protected msPurchaseOrderNumber As String
  Protected miStatus As Integer
  Protected miClosed As Integer
  Protected miPrinted As Integer
  Protected miDownloaded As Integer
  Protected mcNetAmount As Double
  Protected mcGrossAmount As Double
  Protected mcAppliedNet As Double
  Protected mlApprovedByKey As Long
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid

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

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    DualModeQS = True
    InitPage("media_editbc", "")

    'URL QueryString Parameters
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0L, "")
    ' Response.Redirect ends the request, so a missing order key never reaches the database calls.
    If mlPurchaseOrderKey = 0 Then Response.Redirect("bc.aspx")

    GetOrderData()

    SetFocus("ISCICode")

    ' Cancel and a successful Delete return to this same page for the same order, which opens with
    ' an empty form.
    msListingPage = u.BuildLink("bc_traffic.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False)

    If Not IsPostBack Then

      mlPurchaseOrderTrafficKey = u.OverrideBlank(QS("PurchaseOrderTrafficKey", False), 0L, "")

      ' A traffic key of 0 means a new entry, for example a plain link from the order's tabs.
      If mlPurchaseOrderTrafficKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        mbAddMode = False
      End If

    Else
      ' ReadForm must run before the Select Case, because both msCommandButton and mbAddMode come
      ' from the posted form.
      ReadForm()
      Select Case msCommandButton
        Case "Save"
          If mbAddMode Then Insert() Else Update()
          ' After a clean save the form is emptied and switched back to add mode, so the next Save
          ' inserts another entry; with errors the posted values stay on screen for correcting.
          ' Example: saving entry 12 calls Update, and with no errors ClearForm resets the key to
          ' 0.
          If u.ErrorCount = 0 Then
            mbAddMode = True
            ClearForm()
          End If
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "Print"
          Print()
        Case "PrintTraffic"
          PrintTraffic()
      End Select
    End If

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Media
      .AddCrumb("Edit Order (" & msPurchaseOrderNumber & ")", "")
      .AddTab("Order Info", u.BuildLink("bc_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Address / Instructions", u.BuildLink("bc_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Line Items", u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddSelectedTab("Traffic", 80)
      .AddTab("Vendor Invoices", u.BuildLink("bc_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Client Invoices", u.BuildLink("bc_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      ' The action posts the PrintTraffic command handled in the Select Case above.
      .AddAction("Print Traffic", "Submit('PrintTraffic');", "#")
    End With

    ' The list is bound after the command has run, so an insert or delete made in this request
    ' already shows.
    GetList()
    ctlFormButtons.AddStandardButtons(mbAddMode, False)
    AddSecondButton()

    ' ReadForm reads these hidden fields back on the next postback.
    AddField("AddMode", mbAddMode)
    AddField("PurchaseOrderTrafficKey", mlPurchaseOrderTrafficKey)
    AddField("PurchaseOrderKey", mlPurchaseOrderKey)
    AddField("PurchaseOrderNumber", msPurchaseOrderNumber)
    AddField("LinkID", msLinkID)

  End Sub

  ''' <summary>
  ''' Only the entry fields are reset; the order key and number stay, so a new entry attaches to the
  ''' same order.
  ''' </summary>
  Private Sub ClearForm()
    mlPurchaseOrderTrafficKey = 0
    msLinkID = Nothing
    msISCICode = Nothing
    mdShowPercent = 0.0
    mdteStartDate = ""
    mdteEndDate = ""
    msComments = ""
  End Sub

  Private Sub ReadForm()
    ' Sets up the command value that Page_Load's Select Case reads from msCommandButton.
    GetButton("Save", "CommandButton")

    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlPurchaseOrderTrafficKey = u.OverrideBlank(Request.Form("PurchaseOrderTrafficKey"), 0L, "")
    msLinkID = u.OverrideBlank(Request.Form("LinkID"), "")
    msISCICode = u.OverrideBlank(Request.Form("ISCICode"), "")
    ' The message argument is the text used when the posted value is not a number.
    mdShowPercent = u.OverrideBlank(Request.Form("ShowPercent"), 0.0, "The percentage to show the ISCI code is not a valid number", 2)
    mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", -1)
    mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)
    msComments = u.OverrideBlank(Request.Form("Comments"), "")

    ' This replaces the number GetOrderData loaded with the posted hidden field.
    msPurchaseOrderNumber = u.OverrideBlank(Request.Form("PurchaseOrderNumber"), "")

  End Sub

  Private Function ValidateForm() As Boolean

    'Perform the form validation and return true/false
    If mdteStartDate.Length > 0 Then u.ValidateDate(mdteStartDate, "The start date is not a valid date format")
    If mdteEndDate.Length > 0 Then u.ValidateDate(mdteEndDate, "The end date is not a valid date format")

    'No errors, return true
    If u.ErrorCount > 0 Then Return False Else Return True

  End Function

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  Private Sub GetData()
    'Gets the information by the key passed in
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderTrafficKey", SqlDbType.Int, 16, mlPurchaseOrderTrafficKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderTrafficGet")
    If d.Populated = True Then
      'Set the internal variables.
      mlPurchaseOrderTrafficKey = u.OverrideNull(row("PurchaseOrderTrafficKey"), 0L)
      mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0L)
      msLinkID = u.OverrideNull(row("LinkID"), "")
      msISCICode = u.OverrideNull(row("ISCICode"), "")
      mdShowPercent = u.OverrideNull(row("ShowPercent"), 0.0, 2)
      mdteStartDate = u.OverrideNull(row("StartDate"), "")
      mdteEndDate = u.OverrideNull(row("EndDate"), "")
      msComments = u.OverrideNull(row("Comments"), "")

    Else
      ' A missing entry leaves a blank form instead of redirecting, unlike GetOrderData.
      ClearForm()
    End If
  End Sub

  Private Sub Update()

    If Not ValidateForm() Then Exit Sub

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderTrafficKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderTrafficKey), 0, 0)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@ISCICode", SqlDbType.VarChar, 100, u.DBValue(msISCICode), 0, 0)
    d.AddParameterDec("@ShowPercent", u.DBValue(mdShowPercent))
    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(msComments), 0, 0)
    d.ExecNonQuery("sptPurchaseOrderTrafficUpdate")

    ' A negative return value means failure, but only -1 adds a message. On success the entry is
    ' reloaded so the form shows the stored values.
    If d.ReturnValue < 0 Then
      If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
    Else
      SetLastUpdateBy()
      mbAddMode = False
      ctlFormButtons.Updated()
      GetData()
    End If

  End Sub

  Private Sub Insert()

    If Not ValidateForm() Then Exit Sub

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@ISCICode", SqlDbType.VarChar, 100, u.DBValue(msISCICode), 0, 0)
    d.AddParameterDec("@ShowPercent", u.DBValue(mdShowPercent))
    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(msComments), 0, 0)
    ' The new key comes back through this output parameter and is read before GetData, which looks
    ' the entry up by that key.
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptPurchaseOrderTrafficInsert")

    ' When the data layer reports errors, neither branch runs and the add mode stays as posted.
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
        mbAddMode = True
      Else
        mlPurchaseOrderTrafficKey = d.GetIdentity("@oIdentity")
        SetLastUpdateBy()
        mbAddMode = False
        ctlFormButtons.Added()
        GetData()
      End If
    End If
  End Sub

  Private Sub Delete()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderTrafficKey", SqlDbType.Int, 16, mlPurchaseOrderTrafficKey, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderTrafficDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
        ' A refused delete keeps the entry in edit mode so it stays on screen.
        mbAddMode = False
      Else
        SetLastUpdateBy()
        Response.Redirect(msListingPage)
      End If
    End If

  End Sub

  Private Sub SetLastUpdateBy()
    d.RemoveParameters(False)
    ' The stamp goes on the parent order with the current user, limited to the session's company.
    d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)
  End Sub

  Private Sub GetOrderData()

    'Gets the information by the key passed in
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")
    If d.Populated = True Then
      'Set the internal variables.
      msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
      miStatus = u.OverrideNull(row("Status"), 0L)
      miClosed = u.OverrideNull(row("Closed"), 0L)
      miPrinted = u.OverrideNull(row("Printed"), 0L)
      miDownloaded = u.OverrideNull(row("Downloaded"), 0L)
      ' ApprovedByKey is loaded only on this page's header read.
      mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0L)
      mcNetAmount = u.OverrideNull(row("TotalCost"), 0.0, 2)
      mcGrossAmount = u.OverrideNull(row("BillableCost"), 0.0, 2)
      mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0.0, 2)
    Else
      Response.Redirect(msListingPage)
    End If

  End Sub

  Private Sub GetList()

    d.RemoveParameters(False)
    ' Unlike the other calls, this parameter is added without an explicit SQL type or size.
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderTrafficGetList")

    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()

  End Sub

  Private Sub Print()
    AddParam("PurchaseOrderKeys", mlPurchaseOrderKey)
    ' Print sends the key as PurchaseOrderKeys to the purchase-order report, while PrintTraffic
    ' sends it as PurchaseOrderKey to rptBOTraffic.
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder, True, Nothing)
  End Sub

  Private Sub PrintTraffic()
    AddParam("PurchaseOrderKey", mlPurchaseOrderKey)
    RunReport("rptBOTraffic")
  End Sub

End Class
End Namespace
