' Lists billing worksheets that are ready to invoice, optionally narrowed to one client, and on a
' "Generate Invoices" postback turns each ticked worksheet into an invoice through a stored
' procedure. Page_Load reads and checks the posted dates, status, client ID and sort, runs
' BillAll, and then reloads the grid with GetList on every request. GetList writes the pipe-joined
' BillingKeys hidden field that BillAll splits on the next postback, where each key is paired with
' its "BILL" plus key checkbox. The Format and lookup functions take one grid row or key and
' return display text or HTML.
Imports System.Math

Namespace Billing
Public Class worksheets_bill
  Inherits GALTEVIO.Framework.Page

  Protected mdteEndDate As String
  Protected mlProjectBillingStatusKey As Long
  Protected mlNewBillingStatusKey As Long
  Protected mbHasList As Boolean
  Protected msClientID As String
  ''' <summary>
  ''' Zero means no client filter. It stays zero when no client ID is posted or when the posted ID
  ''' fails validation.
  ''' </summary>
  Protected mlClientKey As String = 0
  Protected msSort As String = "BillingID"
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid

  ''' <summary>
  ''' These default to today on first load and are replaced by the posted values on postback.
  ''' </summary>
  Protected msInvoiceDate As String = Now.ToShortDateString
  Protected msPostingDate As String = Now.ToShortDateString
  Protected miCreateAsApproved As Integer = 0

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
    'Put user code to initialize the page here

    UsingCalendar = True
    InitPage("billingeditinvoice")

    ' Billing many worksheets one after another can run long, so the script timeout is set to 1200
    ' seconds.
    Server.ScriptTimeout = 1200

    If IsPostBack Then

      ' HANDLE THE POSTBACK
      mlNewBillingStatusKey = u.OverrideBlank(Request.Form("NewBillingStatusKey"), 0)

      msClientID = u.OverrideBlank(Request.Form("ClientID"))
      msSort = u.OverrideBlank(Request.Form("_sort"), "BillingID")

      msInvoiceDate = u.ToSystemDate(Request.Form("InvoiceDate"))
      msPostingDate = u.ToSystemDate(Request.Form("PostingDate"))
      miCreateAsApproved = u.OverrideBlank(Request.Form("CreateAsApproved"), 0)

      ' The client is looked up only when an ID was posted. An invalid ID adds an error, which
      ' stops invoice generation below.
      If Len(msClientID) > 0 Then
        ' TRY TO SELECT THE CLIENT
        mlClientKey = f.ValidClient(s.CompanyKey, msClientID)
        If mlClientKey = 0 Then u.ErrorAdd("The " & s.LangS("Client") & " ID you selected is invalid")
      End If

      GetButton("Save")

      If u.ErrorCount = 0 Then
        If msCommandButton = "Generate Invoices" Then

          ' Date format is checked only when the date is present, so an empty date gives one
          ' message rather than two.
          If u.Required(msInvoiceDate, "An invoice date is required") Then u.ValidateDate(msInvoiceDate, "The invoice date is not a valid date")
          If u.Required(msPostingDate, "A posting date is required") Then u.ValidateDate(msPostingDate, "The posting date is not a valid date")

          If u.ErrorCount = 0 Then
            BillAll()
          End If
        End If
      End If

    End If

    ' This runs after any billing, so the grid shows the state at that point, including ErrorMsg
    ' values written by Bill.
    GetList()

    With ctlFormTabs
      .Theme = mlTheme
      .AddCrumb("Billing Worksheets", "worksheets.aspx")
      .CCSection = Framework.Controls.CCSection.Billing
      .AddSelectedTab("Create Invoices", 80)
    End With

    AddField("_sort", msSort)

    ctlFormButtons.AddButton("  Search  ")

  End Sub

  Private Sub BillAll()
    ' An empty field splits into a single empty element, which the next line treats as nothing to
    ' bill.
    Dim asKeys As String() = Split(u.OverrideBlank(Request.Form("BillingKeys")), "|")
    If asKeys(0).Length = 0 Then Exit Sub
    Dim lIndex As Long
    For lIndex = 0 To asKeys.Length - 1
      ' Only ticked keys are billed. Each is billed on its own, so one failure does not stop the
      ' rest.
      If u.CheckBoxBoolVal(Request.Form("BILL" & asKeys(lIndex))) Then
        Bill(asKeys(lIndex))
      End If
    Next
    ' The errors for individual worksheets are replaced by one summary. Exception text is kept per
    ' worksheet in ErrorMsg and shown by FormatFooter.
    If u.ErrorCount > 0 Then
      u.ErrorClearAll()
      u.ErrorAdd("There was a problem creating some of the invoices")
    End If
  End Sub

  Private Sub Bill(ByVal lBillingKey As Long)
    d.CommandTimeOut = 1200
    Try
      d.RemoveParameters()
      d.AddParameter("@TopBillingKey", lBillingKey)
      d.AddParameter("@UserKey", s.UserKey)
      d.AddParameter("@BillingStatusKey", mlNewBillingStatusKey)
      d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
      d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)
      d.AddParameter("@CreateAsApproved", SqlDbType.Int, miCreateAsApproved)

      ' This 600-second value replaces the 1200 set above and is the one in force for the
      ' procedure call.
      d.CommandTimeOut = 600
      d.ExecNonQuery("spBillingInvoiceBill")
      ' A negative return value marks a failure. Any other value is used as the key for fetching
      ' the new invoice row to log.
      If d.ReturnValue < 0 Then
        u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)

      Else
        Dim drRow As DataRow = f.GetInvoiceRow(d.ReturnValue)
        If Not drRow Is Nothing Then
          f.LogEvent(s.UserKey, "Client Invoice", CType(drRow("InvoiceKey"), Long), "Generated", u.OverrideNull(drRow("ProjectKey"), 0), "Client Invoice " & u.OverrideNull(drRow("InvoiceNumber")) & " was generated", u.OverrideNull(drRow("InvoiceNumber")))
        End If
      End If

    Catch ex As Exception
      ' overwrite ErrorMsg with the exception message
      Dim sError As String = u.OverrideBlank(ex.Message, "")
      ' An empty exception message leaves ErrorMsg unchanged.
      If Len(sError) > 0 Then
        sError = sError.Substring(0, Len(sError))
        ' Quotes are stripped and the text passed through u.DBSafe because the message is inlined
        ' into the SQL text.
        sError = u.Replace(sError, "'", "")
        sError = u.DBSafe(sError)
        Dim sSQL = "update tBilling set ErrorMsg = '" & sError & "' where BillingKey = " & lBillingKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL, True)
      End If
    End Try
  End Sub

  Private Function GetList()
    'LOAD THE GRID
    Dim sKeys As String = ""

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@ClientKey", u.DBValue(mlClientKey, 0))
    Dim dv As DataView = d.ExecuteDataView("sptBillingGetToInvoiceList")
    ' When no rows come back, BillingKeys is never added, so a later BillAll exits early.
    If d.Populated Then
      dv.Sort = "CustomerID, ProjectNumber"
      mbHasList = True
      Dim dr As DataRowView
      For Each dr In dv
        sKeys &= dr("BillingKey") & "|"
      Next
      ' Drops the trailing pipe, so keys 5 and 9 give "5|9".
      If sKeys.Length > 0 Then sKeys = Left(sKeys, sKeys.Length - 1)
      AddField("BillingKeys", sKeys)
    End If

    PageList.DataSource = dv
    ' The view is re-sorted by the posted sort for display. The key list was already built in
    ' customer and project order.
    dv.Sort = msSort

    PageList.s = s
    PageList.Theme = mlTheme

    PageList.DataBind()

  End Function

  ''' <summary>
  ''' Returns drop-down HTML of project billing statuses, with the argument used as the selected
  ''' status key.
  ''' </summary>
  Protected Function ProjectBillingStatusDD(BillingKey As Long) As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0))
    d.AddParameter("@ProjectBillingStatusKey", BillingKey)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptProjectBillingStatusGetList"), _
    "DisplayName", "ProjectBillingStatusKey"), BillingKey)
  End Function

  Protected Function FormatFooter(row As DataRowView) As String
    FormatFooter = ""
    FormatFooter = u.ToHTML(u.OverrideNull(row("WorkSheetComment")))

    ' The error is appended in bold and is preceded by a line break only when a comment is already
    ' present.
    If u.OverrideNull(row("ErrorMsg")).Length > 0 Then
      If FormatFooter.Length > 0 Then FormatFooter = FormatFooter & "<br>"
      FormatFooter = FormatFooter & "<b>" & u.OverrideNull(row("ErrorMsg")) & "</b>"
    End If

  End Function

  Protected Function FormatEntity(row As DataRowView) As String
    Dim sEntity As String = u.OverrideNull(row("Entity"), "")
    Select Case sEntity
      ' Both client entity kinds are shown with the company's own wording for "Client".
      Case "Client", "ClientParent"
        'the client might have a custom client name
        Return s.LangS("Client")
      Case "Project"
        Return "Project"
      Case "Retainer", "RetainerMaster"
        Return "Retainer"
      Case "Campaign"
        Return "Campaign"
      Case "Product"
        Return "Product"
      Case "Division"
        Return "Division"
      Case Else
        Return u.OverrideNull(row("Entity"), "")
    End Select
  End Function

  Protected Function FormatMaster(row As DataRowView) As String
    ' Only a value of 1 gives YES. A null value becomes 0 and gives NO.
    If u.OverrideNull(row("ParentWorksheet"), 0) = 1 Then
      Return "YES"
    Else
      Return "NO"
    End If
  End Function

  Protected Function FormatOtherInfo(row As DataRowView) As String
    Dim sEntity As String = u.OverrideNull(row("Entity"), "")
    Dim lEntityKey As Long
    ' Only retainer, campaign, product and division rows need a lookup, which is one query per
    ' row. The others get a non-breaking space so the cell is not empty.
    Select Case sEntity
      Case "Client", "ClientParent"
        Return "&nbsp;"
      Case "Project"
        Return "&nbsp;"
      Case "Retainer", "RetainerMaster"
        lEntityKey = u.OverrideNull(row("EntityKey"), 0)
        Return GetRetainerTitle(lEntityKey)
      Case "Campaign"
        lEntityKey = u.OverrideNull(row("EntityKey"), 0)
        Return GetCampaignName(lEntityKey)
      Case "Product"
        lEntityKey = u.OverrideNull(row("EntityKey"), 0)
        Return f.GetClientProductName(lEntityKey)
      Case "Division"
        lEntityKey = u.OverrideNull(row("EntityKey"), 0)
        Return f.GetClientDivisionName(lEntityKey)
      Case Else
        Return "&nbsp;"
    End Select
  End Function

  Protected Function GetRetainerTitle(lRetainerKey As Long) As String
    d.RemoveParameters()
    d.AddParameter("@RetainerKey", lRetainerKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptRetainerGet")
    ' When no row is found, the function ends without a Return and gives Nothing.
    If Not dr Is Nothing Then
      Return u.OverrideNull(dr("Title"), "")
    End If
  End Function

  Protected Function GetCampaignName(lCampaignKey As Long) As String
    d.RemoveParameters()
    d.AddParameter("@CampaignKey", lCampaignKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptCampaignGet")
    ' As in GetRetainerTitle, a missing campaign gives Nothing.
    If Not dr Is Nothing Then
      Return u.OverrideNull(dr("CampaignName"), "")
    End If
  End Function

End Class
End Namespace
