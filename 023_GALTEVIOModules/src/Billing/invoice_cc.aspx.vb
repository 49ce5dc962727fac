' Bills clients' credit cards for a set of selected invoices. It collects the invoice keys posted
' from the invoice list and shows them with their open amounts. On Process it records a receipt,
' applies it to the invoices and charges the card on file. Page_Load drives each postback:
' LoadKeys fixes the key list, Process stages the invoices in a temp table and creates receipts
' one per invoice or one per client and GL company, and ProcessCharge charges each receipt inside
' that receipt's transaction. AddInvoiceStatus and AddCheckStatus collect outcomes per invoice in
' mhtStatus, and GetList shows them in the grid's EmailStatus column.
Imports System.Web.UI

Namespace Billing
Public Class invoice_cc
  Inherits GALTEVIO.Framework.Page
  ''' <summary>
  ''' Invoice keys split from msInvoiceKeys by LoadKeys. Process reads this array and skips entries
  ''' that are not numeric, such as the single empty entry produced when no keys were selected.
  ''' </summary>
  Protected mInvoiceKeys() As String
  ''' <summary>
  ''' Comma-separated invoice keys, e.g. "101,102,105". Page_Load writes it back to the
  ''' BillInvoiceKeys hidden field so each later postback reuses the same selection.
  ''' </summary>
  Protected msInvoiceKeys As String = ""
  Protected miBillMethod As BillMethods
  ''' <summary>
  ''' Per-invoice outcome messages keyed by the invoice key as a string. Process fills it and
  ''' GetList shows it in the EmailStatus column. Only the first message for a key is kept.
  ''' </summary>
  Protected mhtStatus As New Hashtable
  ''' <summary>
  ''' Cleared after a Process run that added no page errors, so the page then offers only Return to
  ''' Invoices and the same selection is not processed again from that post.
  ''' </summary>
  Protected mbShowButtons As Boolean = True
  ''' <summary>
  ''' True when the key list came from the hidden field, which stops LoadKeys from rescanning the
  ''' Print_ checkboxes.
  ''' </summary>
  Protected mbKeysLoaded As Boolean
  Protected msClassID As String
  ''' <summary>
  ''' Class key resolved from msClassID during Process validation; zero means no class is used.
  ''' </summary>
  Protected mlClassKey As Long
  ''' <summary>
  ''' Receipt date kept as a string. It is used as the check date, posting date and deposit ID of
  ''' every receipt created in a run.
  ''' </summary>
  Protected mdteCheckDate As String
  
  ''' <summary>
  ''' Values posted in the BillMethod field. OnePerInvoice creates a receipt and charge for each
  ''' invoice. OnePerClient creates one receipt per client and GL company that covers all of its
  ''' selected invoices.
  ''' </summary>
  Protected Enum BillMethods
    OnePerInvoice = 1
    OnePerClient = 2
  End Enum
  
  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    '
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    '
    InitializeComponent()
  End Sub
  
#Region " Web Form Designer Generated Code "
  
  '''<summary>
  '''Required method for Designer support - do not modify
  '''the contents of this method with the code editor.
  '''</summary>
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
  End Sub
  
  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object
  
#End Region
  
  ''' <summary>
  ''' Runs on every request in a fixed order: read the form inputs, settle the key list, handle the
  ''' pressed button, then bind the grid and buttons. GetList must run after Process so the grid
  ''' shows the statuses Process recorded.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    
    InitPage("billingpayments")
    
    msListingPage = "invoices.aspx"
    ' A blank BillMethod falls back to the OnePerInvoice argument.
    miBillMethod = CType(u.OverrideBlank(Request.Form("BillMethod"), BillMethods.OnePerInvoice, ""), BillMethods)
    msClassID = u.OverrideBlank(Request.Form("ClassID"), s.Session("GL_DefaultClassID"))
    mdteCheckDate = u.ToSystemDate(Request.Form("CheckDate"), Now.ToShortDateString, -1)
    
    msInvoiceKeys = u.OverrideBlank(Request.Form("BillInvoiceKeys"))
    ' A non-empty hidden field means this is a later postback; the first post from the invoice
    ' list carries only the Print_ checkboxes.
    If msInvoiceKeys.Length > 0 Then mbKeysLoaded = True
    LoadKeys()
    
    GetButton("Save", "CommandButton")
    Select Case msCommandButton
      Case "Process"
        ' The class is checked only when Process is pressed. An unknown ID is an error, and a
        ' blank one is allowed unless the company requires classes.
        If msClassID.Length > 0 Then
          mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
          If mlClassKey = 0 Then u.ErrorAdd("The Class ID is not valid")
        Else
          mlClassKey = 0
          If s.RequireClasses Then u.ErrorAdd("A Class is required")
        End If
        ' The date format is validated only when the required check passes, so a blank date yields
        ' one message, not two.
        If u.Required(mdteCheckDate, "A Receipt Date is required") Then u.ValidateDate(mdteCheckDate, "The Receipt Date is not a valid date format")
        If u.ErrorCount = 0 Then
          Process()
          ' AddInvoiceStatus does not touch the error count. A run whose charges failed per
          ' invoice therefore still hides the Process button, and those failures appear only in
          ' the grid.
          If u.ErrorCount = 0 Then mbShowButtons = False
        End If
      Case "Cancel", "Return to Invoices"
        Response.Redirect(msListingPage)
    End Select
    
    GetList()
    
    With ctlFormButtons
      ' Process and Cancel are offered only before a successful run and while there are no errors;
      ' otherwise Return to Invoices is the only button.
      If mbShowButtons And u.ErrorCount = 0 Then
        .AddButton(" Process ")
        .AddButton(" Cancel ")
      Else
        .AddButton(" Return to Invoices ")
      End If
    End With
    
    With ctlFormTabs
      .Theme = CShort(mlTheme)
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
      .AddCrumb(s.LangS("Client") & " Invoices", "invoices.aspx")
      .AddCrumb("Bill Credit Card for Selected Invoices", "")
    End With
    ' Persists the key list so the next postback sets mbKeysLoaded and skips the checkbox scan.
    AddField("BillInvoiceKeys", msInvoiceKeys)
  End Sub
  
  ''' <summary>
  ''' On the first post, builds msInvoiceKeys from checkbox names of the form Print_&lt;key&gt;,
  ''' e.g. Print_101 and Print_105 give "101,105". It then splits the list into mInvoiceKeys.
  ''' </summary>
  Private Sub LoadKeys()
    Dim vKeys() As String = Me.Request.Form.AllKeys
    Dim key As String
    Dim z As Integer
    
    If Not mbKeysLoaded Then
      
      For Each key In vKeys
        If Left(key, 6) = "Print_" Then
          If msInvoiceKeys.Length > 0 Then msInvoiceKeys &= ","
          msInvoiceKeys &= Mid(key, 7)
          z += 1
        End If
      Next
      ' More than 100 selected keys adds an error and returns before the split, so mInvoiceKeys is
      ' left unassigned.
      If z > 100 Then
        u.ErrorAdd("You can only email a maximum of 100 reports at one time")
        Exit Sub
      End If
    End If
    ' Splitting an empty string yields one empty entry, which the numeric parsing in Process
    ' ignores.
    mInvoiceKeys = msInvoiceKeys.Split(","c)
  End Sub

  ''' <summary>
  ''' Rebuilds the key list from only the entries that parse as Long, written in plain numeric form,
  ''' so the text spliced into GetList's IN clause holds only numbers and commas. For example, "101,
  ''' x,007" becomes "101,7". Returns an empty string when no entry parses.
  ''' </summary>
  Private Function CleanKeys(ByVal Keys As String) As String
    Dim sKey As String
    Dim lKey As Long
    Dim sResult As String = ""
    
    For Each sKey In Keys.Split(","c)
      If Long.TryParse(sKey, lKey) Then
        If sResult.Length > 0 Then sResult &= ","
        sResult &= lKey.ToString
      End If
    Next
    Return sResult
  End Function

  ''' <summary>
  ''' Loads the selected invoices of the current company with their open amounts and binds them to
  ''' PageList. Does nothing when no keys were collected.
  ''' </summary>
  Private Sub GetList()
    Dim sSQL As String
    Dim dv As DataView
    Dim drv As DataRowView
    Dim lClientKey As Long
    
    If msInvoiceKeys.Length > 0 Then
      ' Load them all into a temp table and get the initial open amounts.
      sSQL = "SELECT i.InvoiceKey, ISNULL(c.CustomerID,'') + '-' + ISNULL(c.CompanyName,'') AS CompanyName, i.InvoiceNumber, i.InvoiceDate, '' AS EmailStatus,"
      ' The open amount is the total less the received, written-off and retainer amounts, with
      ' each null counted as zero. For example, a total of 500 with 200 received and a retainer of
      ' 50 gives 250. Process uses the same formula.
      sSQL &= " ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) as AmountOpen"
      sSQL &= " FROM tInvoice i (NOLOCK)"
      sSQL &= " INNER JOIN tCompany c (NOLOCK) ON i.ClientKey = c.CompanyKey"
      sSQL &= " WHERE InvoiceKey IN (" & CleanKeys(msInvoiceKeys) & ")"
      ' Limiting the query to the session company drops any keys that belong to other companies.
      sSQL &= " AND i.CompanyKey = @CompanyKey"
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      dv = d.ExecuteDataView(CommandType.Text, sSQL)
      ' Copies each recorded status into the EmailStatus column. The variable named lClientKey
      ' holds the row's InvoiceKey, which matches how mhtStatus is keyed.
      For Each drv In dv
        lClientKey = u.OverrideNull(drv("InvoiceKey"), 0)
        If mhtStatus.ContainsKey(lClientKey.ToString) Then
          drv.BeginEdit()
          drv("EmailStatus") = mhtStatus(lClientKey.ToString)
          drv.EndEdit()
        End If
      Next
      PageList.s = s
      PageList.Theme = mlTheme
      PageList.DataSource = dv
      PageList.DataBind()
    End If
  End Sub
  
  ''' <summary>
  ''' Stages the invoices in a temp table, then creates a receipt, applies it to its invoices and
  ''' charges the card. Each receipt runs in its own transaction, so a failure rolls back only that
  ''' receipt. Failures are recorded per invoice and do not stop the loop.
  ''' </summary>
  Private Sub Process()
    
    ' A SQL Server # temp table is dropped when its session ends, so the statements below rely on
    ' the connection staying open between calls. Finally restores the setting.
    d.AutoCloseConnection = False
    
    Dim sSQL As String
    Dim dv As DataView
    Dim dvClient As DataView
    Dim drv, drvClient As DataRowView
    Dim drOffice As DataRow
    Dim drCompany As DataRow
    Dim lInvoiceKey As Long
    Dim lCheckKey As Long
    Dim bError As Boolean
    Dim lClient As Long
    Dim lGLCompany As Long
    Dim dOpenAmount As Double
    Dim vKeys() As String
    Dim sKey As String
    Dim lKey As Long
    Dim z As Integer
    
    Try
      ' Create the temp table.
      sSQL = "CREATE TABLE #tMassBill"
      sSQL &= " (InvoiceKey int NULL,"
      sSQL &= " ClientKey int NULL,"
      sSQL &= " OfficeKey int NULL,"
      sSQL &= " GLCompanyKey int NULL,"
      sSQL &= " OpenAmount money NULL)"
      d.ExecNonQuery(CommandType.Text, sSQL, True)
      
      ' Put all the invoices to bill in the temp table.
      vKeys = Me.mInvoiceKeys
      For z = 0 To vKeys.Length - 1
        sKey = vKeys(z)
        ' Only keys that parse as numbers are inserted, and they are spliced into the SQL as Long
        ' values.
        If Long.TryParse(sKey, lKey) Then
          sSQL = "INSERT #tMassBill (InvoiceKey) VALUES (" & lKey & ")"
          d.ExecNonQuery(CommandType.Text, sSQL, True)
        End If
      Next
      
      ' Get the client and office and the open amount from the invoices.
      sSQL = "UPDATE #tMassBill"
      ' Rows whose invoice is missing or belongs to another company keep a null ClientKey. Both
      ' bill methods filter those rows out, so such keys get neither a receipt nor a status.
      sSQL &= " SET ClientKey = i.ClientKey, OfficeKey = i.OfficeKey, GLCompanyKey = i.GLCompanyKey "
      sSQL &= " ,OpenAmount = ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0)"
      sSQL &= " FROM" & vbTab & "tInvoice i (NOLOCK)"
      sSQL &= " WHERE" & vbTab & "#tMassBill.InvoiceKey = i.InvoiceKey"
      sSQL &= " AND i.CompanyKey = @CompanyKey"
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      d.ExecNonQuery(CommandType.Text, sSQL, True)
      
      If miBillMethod = BillMethods.OnePerInvoice Then
        
        ' Invoices with an open amount of zero or less are excluded here, so they get no receipt
        ' and no status message.
        sSQL = "SELECT * FROM #tMassBill WHERE ClientKey IS NOT NULL AND OpenAmount > 0 "
        dv = d.ExecuteDataView(CommandType.Text, sSQL)
        If d.Populated Then
          
          For Each drv In dv
            
            bError = False
            lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
            
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            ' The company row supplies DefaultCashAccountKey for the receipt; it is read before
            ' the transaction starts.
            drCompany = d.ExecuteDataRow("sptCompanyGet")
            
            ' From here on, the receipt insert, its application, the charge and the saved card
            ' details commit or roll back together.
            d.BeginTransaction()
            
            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", u.OverrideNull(drv("ClientKey"), 0), 0, 0)
            ' The receipt amount equals the invoice's whole open amount, so the application below
            ' covers the full open balance.
            d.AddParameter("@CheckAmount", u.OverrideNull(drv("OpenAmount"), 0.0, 2), 0, 0)
            d.AddParameter("@CheckDate", u.DBValue(mdteCheckDate), 0, 0)
            d.AddParameter("@PostingDate", u.DBValue(mdteCheckDate), 0, 0)
            d.AddParameter("@ReferenceNumber", DBNull.Value, 0, 0)
            d.AddParameter("@Description", DBNull.Value, 0, 0)
            d.AddParameter("@CashAccountKey", u.OverrideNull(drCompany("DefaultCashAccountKey"), 0), 0, 0)
            d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
            d.AddParameter("@PrepayAccountKey", DBNull.Value, 0, 0)
            d.AddParameter("@DepositID", u.DBValue(mdteCheckDate), 0, 0)
            d.AddParameter("@CheckMethodKey", DBNull.Value, 0, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(drv("GLCompanyKey"), 0), 0, 0)
            d.AddParameter("@OpeningTransaction", 0, 0, 0)
            d.AddIdentity("@oIdentity")
            
            d.ExecNonQuery("sptCheckInsert")
            
            ' The new receipt's key comes back through the identity output. A nonzero
            ' d.ErrorCount, a negative return value or a key of zero or less each counts as
            ' failure.
            lCheckKey = u.OverrideNull(d.GetIdentity("@oIdentity"), 0)
            If d.ErrorCount = 0 Then
              If d.ReturnValue < 0 Then
                AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                bError = True
              End If
              If lCheckKey <= 0 Then
                AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                bError = True
              End If
            Else
              AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
              bError = True
            End If
            
            If Not bError Then
              
              d.RemoveParameters(False)
              d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
              d.AddParameter("@CheckKey", lCheckKey, 0, 0)
              d.AddParameter("@InvoiceKey", lInvoiceKey, 0, 0)
              d.AddParameter("@SalesAccountKey", DBNull.Value, 0, 0)
              d.AddParameter("@OfficeKey", u.DBValue(drv("OfficeKey"), 0), 0, 0)
              d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
              d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
              d.AddParameter("@Description", DBNull.Value, 0, 0)
              d.AddParameter("@Amount", u.OverrideNull(drv("OpenAmount"), 0.0, 2), 0, 0)
              d.AddParameter("@Prepay", 0, 0, 0)
              d.AddParameter("@NoOverApplyCheck", 1, 0, 0)
              d.AddIdentity("@oIdentity")
              
              d.ExecNonQuery("sptCheckApplInsert")
              
              If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                  AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                  bError = True
                End If
                If u.OverrideNull(d.GetIdentity("@oIdentity"), 0) <= 0 Then
                  AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                  bError = True
                End If
              Else
                AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                bError = True
              End If
              
            End If
            
            If Not bError Then
              ' The charge runs only after the receipt and its application exist, because
              ' ProcessCharge reads the receipt back and reports through its applied invoices. A
              ' declined or failed charge rolls both back.
              If Not ProcessCharge(lCheckKey) Then
                bError = True
              End If
            End If
            
            If bError Then
              d.RollbackTransaction()
            Else
              d.CommitTransaction()
            End If
            
          Next
        End If
        
      Else ' client
        
        ' Groups by client and GL company, with a null GL company treated as 0, so a client whose
        ' invoices span GL companies gets one receipt per GL company.
        sSQL = "SELECT DISTINCT ClientKey, ISNULL(GLCompanyKey, 0) AS GLCompanyKey FROM #tMassBill WHERE ClientKey IS NOT NULL "
        dvClient = d.ExecuteDataView(CommandType.Text, sSQL)
        If d.Populated Then
          
          For Each drvClient In dvClient
            
            lClient = u.OverrideNull(drvClient("ClientKey"), 0)
            lGLCompany = u.OverrideNull(drvClient("GLCompanyKey"), 0)
            
            ' Sums every staged open amount in the group, including zero and negative ones. For
            ' example, invoices open at 300 and -50 give one receipt for 250.
            sSQL = "SELECT SUM(OpenAmount) AS OpenAmount FROM #tMassBill WHERE ClientKey = " & lClient
            sSQL &= " AND ISNULL(GLCompanyKey, 0) = " & lGLCompany
            drOffice = d.ExecuteDataRow(CommandType.Text, sSQL)
            If Not IsNothing(drOffice) Then
              dOpenAmount = u.OverrideNull(drOffice("OpenAmount"), 0.0, 2)
              ' Groups totaling zero or less get no receipt; every invoice in them gets the $0
              ' message instead.
              If dOpenAmount > 0 Then
                
                bError = False
                
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                drCompany = d.ExecuteDataRow("sptCompanyGet")
                
                d.BeginTransaction()
                
                d.RemoveParameters(False)
                d.AddParameter("@ClientKey", lClient, 0, 0)
                d.AddParameter("@CheckAmount", dOpenAmount, 0, 0)
                d.AddParameter("@CheckDate", u.DBValue(mdteCheckDate), 0, 0)
                d.AddParameter("@PostingDate", u.DBValue(mdteCheckDate), 0, 0)
                d.AddParameter("@ReferenceNumber", DBNull.Value, 0, 0)
                d.AddParameter("@Description", DBNull.Value, 0, 0)
                d.AddParameter("@CashAccountKey", u.OverrideNull(drCompany("DefaultCashAccountKey"), 0), 0, 0)
                d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
                d.AddParameter("@PrepayAccountKey", DBNull.Value, 0, 0)
                d.AddParameter("@DepositID", u.DBValue(mdteCheckDate), 0, 0)
                d.AddParameter("@CheckMethodKey", DBNull.Value, 0, 0)
                d.AddParameter("@GLCompanyKey", u.DBValue(lGLCompany, 0), 0, 0)
                d.AddParameter("@OpeningTransaction", 0, 0, 0)
                d.AddIdentity("@oIdentity")
                
                d.ExecNonQuery("sptCheckInsert")
                
                lCheckKey = u.OverrideNull(d.GetIdentity("@oIdentity"), 0)
                If d.ErrorCount = 0 Then
                  If d.ReturnValue < 0 Then
                    bError = True
                  End If
                  If lCheckKey <= 0 Then
                    bError = True
                  End If
                Else
                  bError = True
                End If
                
                ' When the receipt itself failed, every invoice in the group is marked, since none
                ' of them can be applied.
                If bError Then
                  sSQL = "SELECT InvoiceKey " & " FROM #tMassBill WHERE ClientKey = " & lClient
                  sSQL &= " AND ISNULL(GLCompanyKey, 0) = " & lGLCompany
                  dv = d.ExecuteDataView(CommandType.Text, sSQL)
                  For Each drv In dv
                    lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
                    AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                  Next
                End If
                
                If Not bError Then
                  
                  ' Each invoice in the group is applied for its own open amount, including zero
                  ' or negative ones, so together they add up to the receipt amount. A failed
                  ' application marks that invoice and the loop continues, and any failure rolls
                  ' back the whole group.
                  sSQL = "SELECT InvoiceKey, OpenAmount, OfficeKey FROM #tMassBill WHERE ClientKey = " & lClient
                  sSQL &= " AND ISNULL(GLCompanyKey, 0) = " & lGLCompany
                  dv = d.ExecuteDataView(CommandType.Text, sSQL)
                  If d.Populated Then
                    
                    For Each drv In dv
                      
                      lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
                      
                      d.RemoveParameters(False)
                      d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                      d.AddParameter("@CheckKey", lCheckKey, 0, 0)
                      d.AddParameter("@InvoiceKey", lInvoiceKey, 0, 0)
                      d.AddParameter("@SalesAccountKey", DBNull.Value, 0, 0)
                      d.AddParameter("@OfficeKey", u.DBValue(drv("OfficeKey"), 0), 0, 0)
                      d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
                      d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
                      d.AddParameter("@Description", DBNull.Value, 0, 0)
                      d.AddParameter("@Amount", u.OverrideNull(drv("OpenAmount"), 0.0, 2), 0, 0)
                      d.AddParameter("@Prepay", 0, 0, 0)
                      d.AddParameter("@NoOverApplyCheck", 1, 0, 0)
                      d.AddIdentity("@oIdentity")
                      
                      d.ExecNonQuery("sptCheckApplInsert")
                      If d.ErrorCount = 0 Then
                        If d.ReturnValue < 0 Then
                          AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                          bError = True
                        End If
                        If u.OverrideNull(d.GetIdentity("@oIdentity"), 0) <= 0 Then
                          AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                          bError = True
                        End If
                        
                      Else
                        AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
                        bError = True
                      End If
                    Next
                  End If
                  
                End If
                
                If Not bError Then
                  ' One charge covers the whole group's receipt, so a declined card rolls back
                  ' every application in the group.
                  If Not ProcessCharge(lCheckKey) Then
                    bError = True
                  End If
                End If
                
                If bError Then
                  d.RollbackTransaction()
                Else
                  d.CommitTransaction()
                End If
                
              Else
                
                ' Set error status for all invoices.
                sSQL = "SELECT InvoiceKey FROM #tMassBill WHERE ClientKey = " & lClient
                sSQL &= " AND ISNULL(GLCompanyKey, 0) = " & lGLCompany
                dv = d.ExecuteDataView(CommandType.Text, sSQL)
                If d.Populated Then
                  For Each drv In dv
                    AddInvoiceStatus(u.OverrideNull(drv("InvoiceKey")), "The open amounts for the invoices for this client where $0.")
                  Next
                End If
              End If
              
            End If
            
          Next
        End If
        
      End If
      
    Catch ex As Exception
      ' An exception rolls back the current receipt's transaction, adds a page error and ends the
      ' run. Receipts committed earlier stay committed.
      d.RollbackTransaction()
      u.ErrorAdd("An error occurred while processing the credit cards. <br>" & ex.Message)
    Finally
      d.AutoCloseConnection = True
    End Try
  End Sub
  
  ''' <summary>
  ''' Charges the card for one receipt. It loads gateway settings from the company preferences,
  ''' reads the receipt's client, amount and card details, falls back to the client's stored billing
  ''' info, and submits the charge. Returns True only when the charge is approved without error text
  ''' and the card details are saved against the receipt. Each outcome is reported to the receipt's
  ''' invoices through AddCheckStatus.
  ''' </summary>
  Private Function ProcessCharge(ByVal CheckKey As Long) As Boolean
    Dim charge As New GALTEVIO.Framework.ChargeMgr
    Dim sAddress As String = ""
    Dim sName As String = ""
    Dim sAddress1 As String = ""
    Dim sAddress2 As String = ""
    Dim sAddress3 As String = ""
    Dim sCity As String = ""
    Dim sState As String = ""
    Dim sPostalCode As String = ""
    Dim sCCNumber As String = ""
    Dim sCardHolderName As String = ""
    Dim lCustomerContactKey As Long
    Dim sComment As String = ""
    Dim sExpMonth As String = ""
    Dim sExpYear As String = ""
    Dim sCVV As String = ""
    
    With charge
      ' row is declared outside this method and is reused in turn for the preference row, the
      ' receipt row and the client row.
      row = f.GetPreferenceRow(s.CompanyKey)
      If Not IsNothing(row) Then
        
        ' A CCProcessor of zero means no processor is set up, so nothing is charged and the caller
        ' rolls the receipt back.
        If u.OverrideNull(row.Item("CCProcessor"), 0) = 0 Then
          AddCheckStatus(CheckKey, "You must first set up your credit card processing information")
          Return False
        End If
        
        .CCProcessor = u.OverrideNull(row.Item("CCProcessor"), 0)
        .CCPartner = u.OverrideNull(row.Item("CCPartnerID"))
        .CCLoginID = u.OverrideNull(row.Item("CCLoginID"))
        .CCPassword = u.OverrideNull(row.Item("CCPassword"))
        .CCAltURL = u.OverrideNull(row.Item("CCAltURL"))
        .ANTranKey = u.OverrideNull(row.Item("ANTranKey"))
        .ANHashSecret = u.OverrideNull(row.Item("ANHashSecret"))
        
        d.RemoveParameters(False)
        d.AddParameter("@CheckKey", SqlDbType.Int, 16, CheckKey, 0, 0)
        row = d.ExecuteDataRow("sptCheckGet")
        If d.Populated Then
          
          Dim lClientKey As Long = CType(row.Item("ClientKey"), Long)
          sCCNumber = u.OverrideNull(row.Item("CCNumber"))
          .CustomerCountry = u.OverrideNull(row.Item("BCountry"))
          .CustomerEmail = u.OverrideNull(row.Item("Email"))
          .CustomerID = u.OverrideNull(row.Item("ClientID"))
          .CustomerPhone = u.OverrideNull(row.Item("Phone1"))
          lCustomerContactKey = u.OverrideNull(row.Item("CustomerContactKey"), 0)
          ' The charge uses the AppliedAmount read back with the receipt, not an amount passed in
          ' from Process.
          .Amount = u.OverrideNull(row.Item("AppliedAmount"), 0)
          
          ' Load the company billing info.
          If u.OverrideNull(row.Item("CardHolderName")).Length = 0 And u.OverrideNull(row.Item("CCNumber")).Length = 0 Then
            ' Reached when the receipt carries neither a cardholder name nor a card number, so the
            ' client's stored billing details are used instead.
            d.RemoveParameters(False)
            row = f.GetCompanyRow(lClientKey)
            ' CompanyName is passed as the fallback for a blank CardHolderName.
            sCardHolderName = u.OverrideNull(row.Item("CardHolderName"), u.OverrideNull(row.Item("CompanyName")))
            ' A BillingAddressKey above zero selects the DB-prefixed address columns; otherwise
            ' the D-prefixed columns are used.
            If u.OverrideNull(row.Item("BillingAddressKey"), 0) > 0 Then
              sAddress1 = u.OverrideNull(row.Item("DBAddress1"))
              sAddress2 = u.OverrideNull(row.Item("DBAddress2"))
              sAddress3 = u.OverrideNull(row.Item("DBAddress3"))
              sCity = u.OverrideNull(row.Item("DBCity"))
              sState = u.OverrideNull(row.Item("DBState"))
              sPostalCode = u.OverrideNull(row.Item("DBPostalCode"))
            Else
              sAddress1 = u.OverrideNull(row.Item("DAddress1"))
              sAddress2 = u.OverrideNull(row.Item("DAddress2"))
              sAddress3 = u.OverrideNull(row.Item("DAddress3"))
              sCity = u.OverrideNull(row.Item("DCity"))
              sState = u.OverrideNull(row.Item("DState"))
              sPostalCode = u.OverrideNull(row.Item("DPostalCode"))
            End If
            ' Stored card numbers pass through Decrypt before use and through Encrypt again when
            ' saved after approval.
            sCCNumber = u.Decrypt(u.OverrideNull(row.Item("CCNumber")), True, False)
            sExpMonth = u.OverrideNull(row.Item("ExpMonth"))
            sExpYear = u.OverrideNull(row.Item("ExpYear"))
            sCVV = u.OverrideNull(row.Item("CVV"))
          Else
            sCardHolderName = u.OverrideNull(row.Item("CardHolderName"))
            sAddress1 = u.OverrideNull(row.Item("Address1"))
            sAddress2 = u.OverrideNull(row.Item("Address2"))
            sAddress3 = u.OverrideNull(row.Item("Address3"))
            sCity = u.OverrideNull(row.Item("City"))
            sState = u.OverrideNull(row.Item("State"))
            sPostalCode = u.OverrideNull(row.Item("PostalCode"))
            sComment = u.OverrideNull(row.Item("Comment"))
            sCCNumber = u.Decrypt(u.OverrideNull(row.Item("CCNumber")), True, False)
            sExpMonth = u.OverrideNull(row.Item("ExpMonth"))
            sExpYear = u.OverrideNull(row.Item("ExpYear"))
            sCVV = u.OverrideNull(row.Item("CVV"))
          End If
          
          ' Set the values for the charge request
          .CardHolderName = sCardHolderName
          .CCNumber = sCCNumber
          .City = sCity
          .State = sState
          .PostalCode = sPostalCode
          .Comment = sComment
          .ExpMonth = sExpMonth
          .ExpYear = sExpYear
          .CVV = sCVV
          
          ' Set the message to be in the pay page.
          sAddress = sAddress1
          ' Address2 and Address3 are combined onto Address1 to form the single Address value sent
          ' with the charge. The separate parts are what get saved after approval.
          sAddress = u.AppendText(sAddress, " ", sAddress2, "<br>", "")
          sAddress = u.AppendText(sAddress, " ", sAddress3, "<br>", "")
          .Address = sAddress
          
        Else
          ' Records the status against the receipt's invoices.
          AddCheckStatus(CheckKey, "No billing information was found for this client")
        End If
        
        If .ProcessCharge() Then
          ' A charge call can return True yet still report error text. That case counts as a
          ' failure, and the text becomes the status.
          If .ErrorHTML(False).Length > 0 Then
            AddCheckStatus(CheckKey, .ErrorHTML(False))
          Else
            ' something went right.
            AddCheckStatus(CheckKey, "Transaction Approved. Authorization Code: " & .AuthCode)
            ' Save the credit card information with the check.
            d.RemoveParameters(False)
            ' The card details are saved before the caller commits, so they are kept only if the
            ' receipt is committed.
            d.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(CheckKey), 0, 0)
            d.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, u.DBValue(sCardHolderName), 0, 0)
            d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(sAddress1), 0, 0)
            d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(sAddress2), 0, 0)
            d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(sAddress3), 0, 0)
            d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(sCity), 0, 0)
            d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(sState), 0, 0)
            d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(sPostalCode), 0, 0)
            d.AddParameter("@CustomerContactKey", u.DBValue(lCustomerContactKey), 0, 0)
            d.AddParameter("@Comment", SqlDbType.VarChar, 500, u.DBValue(sComment), 0, 0)
            d.AddParameter("@CCNumber", SqlDbType.VarChar, 200, u.DBValue(u.Encrypt(sCCNumber, True, False, False)), 0, 0)
            d.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, u.DBValue(sExpMonth), 0, 0)
            d.AddParameter("@ExpYear", SqlDbType.VarChar, 2, u.DBValue(sExpYear), 0, 0)
            ' CVV is written as null, so it is not kept with the receipt.
            d.AddParameter("@CVV", SqlDbType.VarChar, 10, DBNull.Value, 0, 0)
            d.AddParameter("@AuthCode", SqlDbType.VarChar, 100, u.DBValue(.AuthCode), 0, 0)
            ' The reference number is the card's last four digits plus the authorization code; a
            ' card ending 1234 with code AB12 gives "1234-AB12".
            d.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, u.DBValue(Right(sCCNumber, 4) & "-" & .AuthCode), 0, 0)
            d.ExecNonQuery("sptCheckUpdateCC")
            Return True
          End If
        Else
          AddCheckStatus(CheckKey, .ErrorHTML(False))
        End If
      End If
      ' Every path other than an approved, error-free charge ends here with False.
      Return False
    End With
  End Function
  
  ''' <summary>
  ''' Records a message for an invoice key unless one is already present, so the first failure
  ''' reported for an invoice is the one shown. Long keys arrive in their string form, which matches
  ''' GetList's lookup.
  ''' </summary>
  Private Sub AddInvoiceStatus(ByVal Key As String, ByVal Msg As String)
    If Not mhtStatus.ContainsKey(Key) Then mhtStatus.Add(Key, Msg)
  End Sub
  
  ''' <summary>
  ''' Sends one message to every invoice the receipt is applied to, found by looking up the
  ''' receipt's invoices. It is called after the applications are inserted, so those invoices can be
  ''' found. If the lookup returns no rows, no status is recorded.
  ''' </summary>
  Private Sub AddCheckStatus(ByVal CheckKey As Long, ByVal Msg As String)
    Dim dv As DataView
    Dim drv As DataRowView
    
    d.RemoveParameters(False)
    d.AddParameter("@CheckKey", CheckKey, 0, 0)
    dv = d.ExecuteDataView("sptCheckGetInvoices")
    If d.Populated Then
      For Each drv In dv
        AddInvoiceStatus(u.OverrideNull(drv("InvoiceKey")), Msg)
      Next
    End If
  End Sub
  
End Class
End Namespace
