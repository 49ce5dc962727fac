' Shows the client-invoice tab for one purchase order. Page_Load reads PurchaseOrderKey from the
' query string and sends the user back to bc.aspx when it is 0. It then calls GetData to load the
' order header and GetList to bind the order's invoices to the PageList grid. GetData runs first
' because the order number it loads labels the breadcrumb. The other tabs link to sibling order
' pages that carry the same key.
Namespace Media
Public Class bc_invoice
  Inherits GALTEVIO.Framework.Page

  Protected mlPurchaseOrderKey As Long
  Protected msPurchaseOrderNumber As String
  Protected miStatus As Integer
  Protected miClosed As Integer
  Protected miPrinted As Integer
  Protected miDownloaded As Integer
  Protected mcNetAmount As Double
  Protected mcGrossAmount As Double
  Protected mcAppliedNet As Double
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid

#Region " Web Form Designer Generated Code "

  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object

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
    InitPage("media_editbc", "")

    'URL QueryString Parameters
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0L, "")
    ' Response.Redirect ends the request here, so nothing below runs without a key.
    If mlPurchaseOrderKey = 0 Then Response.Redirect("bc.aspx")

    GetData()
    GetList()

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Media
      .AddCrumb("Edit Order (" & msPurchaseOrderNumber & ")", "")
      .AddTab("Order Info", u.BuildLink("bc_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Address / Instructions", u.BuildLink("bc_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Line Items", u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Traffic", u.BuildLink("bc_traffic.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Vendor Invoices", u.BuildLink("bc_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddSelectedTab("Client Invoices", 80)
    End With
  End Sub

  Private Sub GetList()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    ' POKind is passed as 2 alongside the key; RemoveParameters runs first so no parameter from an
    ' earlier call on d is sent with this procedure.
    d.AddParameter("@POKind", 2, 0, 0)
    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderGetInvoiceList")

    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()

  End Sub

  Private Sub GetData()

    'Gets the information by the key passed in
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")
    ' When sptPurchaseOrderGet returns no row, the user is redirected instead of seeing an empty
    ' header, and GetList's grid is never rendered.
    If d.Populated = True Then
      'Set the internal variables.
      msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
      miStatus = u.OverrideNull(row("Status"), 0L)
      miClosed = u.OverrideNull(row("Closed"), 0L)
      miPrinted = u.OverrideNull(row("Printed"), 0L)
      miDownloaded = u.OverrideNull(row("Downloaded"), 0L)
      ' The three amounts default to 0.0 when the column is null; 2 is passed as an extra argument
      ' to the same helper.
      mcNetAmount = u.OverrideNull(row("TotalCost"), 0.0, 2)
      mcGrossAmount = u.OverrideNull(row("BillableCost"), 0.0, 2)
      mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0.0, 2)
    Else
      Response.Redirect(msListingPage)
    End If

  End Sub

End Class
End Namespace
