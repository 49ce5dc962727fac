' Shows one insertion order and lets the user approve or reject it. Page_Load takes the order key
' from the query string. On a postback, it reads the posted form and asks IsPendingForCompany to
' re-read the order before Approve or Reject writes a new status and emails the order's creator.
' Every request then fills the protected record fields through GetData, builds the custom fields
' from the keys GetData loaded, and binds both grids. The key is written back as a hidden field so
' that the next postback can recover it.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Data.SqlClient
Namespace Approval
#Region " Class Definition "
Public Class approve_io
  Inherits ReportPage
  ' ************************************************************************************************
  ' PurchaseOrder
  ' ************************************************************************************************
  ' Record Variables
  Protected mlPurchaseOrderKey As Long
  ''' <summary>
  ''' Owning company read from the order row; GetData copies it here only after confirming it equals
  ''' the session's company.
  ''' </summary>
  Protected mlCompanyKey As Long
  ''' <summary>
  ''' Always set to 1 by GetData, whatever the row holds.
  ''' </summary>
  Protected miPOKind As Integer
  Protected mlPurchaseOrderTypeKey As Long
  Protected msPurchaseOrderNumber As String
  Protected mlProjectKey As Long
  Protected mlTaskKey As Long
  Protected mlItemKey As Long
  Protected mlVendorKey As Long
  Protected msContact As String
  ''' <summary>
  ''' Date values are kept as strings, with an empty string when the column is null.
  ''' </summary>
  Protected mdteDateCreated As String
  Protected mdtePODate As String
  Protected mdteDueDate As String
  Protected msOrderedBy As String
  Protected mlRevision As Long
  Protected mdteApprovedDate As String
  Protected mlApprovedByKey As Long
  Protected msApprovalComments As String
  ''' <summary>
  ''' Order status as read by GetData; any value other than 2 makes the page queue a window close.
  ''' </summary>
  Protected miStatus As Integer
  Protected miClosed As Integer
  Protected miPrinted As Integer
  Protected miDownloaded As Integer
  Protected mdteDateAdded As String
  Protected mdteDateUpdated As String
  Protected mlLastUpdateBy As Long
  Protected mlCustomFieldKey As Long
  Protected mlHeaderTextKey As Long
  Protected mlFooterTextKey As Long
  Protected mlClassKey As Long
  Protected msVendorID As String
  Protected msVendorName As String
  Protected msProjectNumber As String
  Protected msTaskID As String
  Protected msItemID As String
  Protected msClassID As String
  Protected msLastUpdateBy As String
  Protected msPurchaseOrderType As String
  Protected msApprovedByName As String
  ''' <summary>
  ''' Net, gross and applied amounts come from the TotalCost, BillableCost and AppliedCost columns,
  ''' defaulting to 0.
  ''' </summary>
  Protected mcNetAmount As Double
  Protected mcGrossAmount As Double
  Protected mcAppliedNet As Double
  Protected msStationID As String
  Protected msStationName As String
  ''' <summary>
  ''' Custom field helper; LoadCF chooses its field set and Page_Load renders it into
  ''' msCustomFields.
  ''' </summary>
  Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
  ''' <summary>
  ''' Grid bound to spec sheet links for this order.
  ''' </summary>
  Protected SpecList As DataGrid
  Protected msCustomFields As String

  ''' <summary>
  ''' Grid bound to the order's detail lines.
  ''' </summary>
  Protected PageList As DataGrid

  Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable

  '--Page Variables
  Protected mlUserKey As Long
  Protected miAction As Integer
  Protected msMessage As String
  Protected msEditLink As String
  Protected mbMobile As Boolean

#End Region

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

#Region " Page Events "
  ''' <summary>
  ''' Control runs in a fixed order: reading and acting on a postback come first, followed by page
  ''' chrome and data loading on every request, including the request that has just approved or
  ''' rejected.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitPage("", "")
    moCF.Session = s

    ' Any nonzero mobile value hides the tab bar further down.
    mbMobile = u.OverrideBlank(Request.QueryString("mobile"), 0, "") <> 0
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")
    ' A missing key only queues the close script, so the rest of the load still runs with key 0.
    If mlPurchaseOrderKey = 0 Then
      msStatus = "No Data Returned"
      CloseForm()
    End If


    ' Status is checked against a fresh database read, so a page left open after another user has
    ' acted cannot change the order again.
    If IsPostBack Then
      ReadForm()
      Select Case msCommandButton
        Case "Approve"
          If IsPendingForCompany() Then
            Approve()
          Else
            msStatus = "No Data Returned"
          End If
          ' Closing is queued whether or not the action ran; msStatus carries the outcome to the
          ' button bar.
          CloseForm()
        Case "Reject"
          If IsPendingForCompany() Then
            Reject()
          Else
            msStatus = "No Data Returned"
          End If
          CloseForm()
      End Select

    End If


    With ctlFormButtons
      .AddButton(" Approve ")
      .AddButton(" Reject ")
      .StatusMsg = msStatus
    End With

    With ctlFormTabs
      If mbMobile = True Then
        .Visible = False
      Else
        .Theme = mlTheme
        .CCSection = CCSection.Staff
        .AddCrumb("Insertion Orders", "")
      End If
    End With

    AddSecondButton()

    ' GetData must come before LoadCF, which depends on the custom field and type keys that
    ' GetData fills.
    GetData()

    LoadCF()

    msCustomFields = moCF.RenderForDisplay(s, False)

    GetList()
    GetSpecList()

    ' Round-trips the key so ReadForm can read it from the posted form.
    AddField("PurchaseOrderKey", CStr(mlPurchaseOrderKey))

  End Sub

#End Region

#Region " Private Methods "
  ''' <summary>
  ''' Only adds client script to the response; server-side processing continues.
  ''' </summary>
  Private Sub CloseForm()
    AddScript("WindowClose", "window.close();")
  End Sub

  Private Sub ClearForm()

  End Sub

  ''' <summary>
  ''' Posted values replace those from the query string: a blank comment becomes an empty string,
  ''' and a blank key becomes 0.
  ''' </summary>
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")
    msApprovalComments = u.OverrideBlank(Request("ApprovalComments"), "")

    mlPurchaseOrderKey = CType(u.OverrideBlank(Request("PurchaseOrderKey").ToString(), 0, ""), Long)

  End Sub

  ''' <summary>
  ''' True only when u.ErrorCount is zero.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  Private Sub Cancel()
    CloseForm()
  End Sub
#End Region

#Region " Page Specific Data Access and Methods"

  ''' <summary>
  ''' Loads the order into the record fields. An order owned by another company is refused: the key
  ''' is zeroed and the close script queued. A missing row also closes the page.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")

    If d.Populated Then
      ' The company comparison runs before any field is filled, so a foreign order's values are
      ' never copied into the page fields.
      If row("CompanyKey") <> s.CompanyKey Then
        mlPurchaseOrderKey = 0
        msStatus = "No Data Returned"
        CloseForm()
      Else
        mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
        mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
        miPOKind = 1
        mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
        msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
        msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")
        ' Combines number and name into one label, for example "P100 - Spring Campaign".
        msProjectNumber = u.OverrideNull(row("ProjectNumber")) & " - " & u.OverrideNull(row("ProjectName"))
        msTaskID = u.OverrideNull(row("TaskID"))
        msItemID = u.OverrideNull(row("ItemID"))
        msClassID = u.OverrideNull(row("ClassID"))
        msVendorID = u.OverrideNull(row("VendorID"))
        msVendorName = u.OverrideNull(row("CompanyName"))
        mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
        msContact = u.OverrideNull(row("Contact"), "")
        mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
        mdtePODate = u.OverrideNull(row("PODate"), "")
        mdteDueDate = u.OverrideNull(row("DueDate"), "")
        msOrderedBy = u.OverrideNull(row("OrderedBy"), "")
        msStationID = u.OverrideNull(row("StationID"), "")
        msStationName = u.OverrideNull(row("StationName"), "")
        mlRevision = u.OverrideNull(row("Revision"), 0)
        mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
        mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
        msApprovedByName = u.OverrideNull(row("ApprovedByName"))
        msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
        miStatus = u.OverrideNull(row("Status"), 0)
        miClosed = u.OverrideNull(row("Closed"), 0)
        miPrinted = u.OverrideNull(row("Printed"), 0)
        miDownloaded = u.OverrideNull(row("Downloaded"), 0)
        mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
        mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
        mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
        mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
        mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)
        mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
        mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
        mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
      End If

      ' In the company-mismatch branch miStatus is not reloaded, so it keeps whatever value it
      ' already held.
      If miStatus <> 2 Then
        CloseForm()
      End If

    Else
      CloseForm()
    End If
  End Sub

  ''' <summary>
  ''' Returns true only when the key is nonzero, the row exists, the row's company matches the
  ''' session and its status is 2. Each failure returns false rather than throwing.
  ''' </summary>
  Private Function IsPendingForCompany() As Boolean
    If mlPurchaseOrderKey = 0 Then Return False
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    Dim oRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    If Not d.Populated OrElse IsNothing(oRow) Then Return False
    If CLng(u.OverrideNull(oRow("CompanyKey"), 0)) <> CLng(s.CompanyKey) Then Return False
    Return CInt(u.OverrideNull(oRow("Status"), 0)) = 2
  End Function

  Private Sub GetList()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)

    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
    PageList.Theme = mlTheme
    PageList.s = s
    PageList.DataBind()

  End Sub

  ''' <summary>
  ''' Links are looked up by entity type "IO" and the order key; the grid is disposed right after
  ''' binding.
  ''' </summary>
  Private Sub GetSpecList()
    d.RemoveParameters(False)
    d.AddParameter("@EntityKey", mlPurchaseOrderKey, 0, 0)
    d.AddParameter("@Entity", "IO", 0, 0)
    SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
    SpecList.DataBind()
    SpecList.Dispose()

  End Sub

  ''' <summary>
  ''' The order's own custom field key takes priority. Without it, the header field set of the
  ''' order's type is used. When both keys are 0, moCF.GetData runs with neither set.
  ''' </summary>
  Private Sub LoadCF()
    moCF.Session = s

    If mlCustomFieldKey = 0 Then
      If mlPurchaseOrderTypeKey > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
        Dim oRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        moCF.FieldSetKey = u.OverrideNull(oRow("HeaderFieldSetKey"), 0)
      End If
    Else
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If

    moCF.GetData()

  End Sub

  ''' <summary>
  ''' Writes status 4, with the current user as approver and the posted comments. It then re-reads
  ''' the order to get its number for the event log and the email.
  ''' </summary>
  Private Sub Approve()
    Dim sSubject As String = ""
    Dim sPONumber As String = ""

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    msStatus = "(Approved)"

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    Dim oRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    sPONumber = u.OverrideNull(oRow("PurchaseOrderNumber"))
    ' With number 1001 and comment "ok", the subject becomes "Insertion Order 1001 was approved
    ' with comments: ok".
    If msApprovalComments.Length > 0 Then
      sSubject = "Insertion Order " & sPONumber & " was approved with comments: " & msApprovalComments
    Else
      sSubject = "Insertion Order " & sPONumber & " was approved."
    End If
    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Approved", 0, sSubject, sPONumber, "", 0)

    If Not IsNothing(oRow) Then
      ' Mail goes to the creator only when a creator is recorded, the creator is not the current
      ' user and the creator has an email address.
      If (u.OverrideNull(oRow("CreatedByKey"), 0) > 0 And u.OverrideNull(oRow("CreatedByKey"), 0) <> s.UserKey) Then
        Dim oDr As DataRow = f.GetUserRow(CType(oRow("CreatedByKey"), Long))
        If Not IsNothing(oDr) Then
          If (u.OverrideNull(oDr("Email"))).Length > 0 Then
            Dim oST As New SMTP(s, Nothing)
            ' The body is rendered from email_io.aspx with Action=2; mail is sent only when that
            ' rendering succeeds.
            If oST.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
              oST.AddTo(oDr("Email"), "")
              oST.Subject = "Your Insertion Order has been approved"
              ' Falls back to the system address when the user has no email.
              oST.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
              oST.SendMail("", "", 0)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Mirrors Approve but writes status 3 and renders the email with Action=3. It logs no event.
  ''' </summary>
  Private Sub Reject()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
    d.AddParameter("@Status", 3, 0, 0)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    msStatus = "(Rejected)"

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    Dim oRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    If (u.OverrideNull(oRow("CreatedByKey"), 0) > 0 And u.OverrideNull(oRow("CreatedByKey"), 0) <> s.UserKey) Then
      Dim oDr As DataRow = f.GetUserRow(CType(oRow("CreatedByKey"), Long))
      If Not IsNothing(oDr) Then
        If (u.OverrideNull(oDr("Email"))).Length > 0 Then
          Dim oST As New SMTP(s, Nothing)
          If oST.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
            oST.AddTo(oDr("Email"), "")
            oST.Subject = "Your Insertion Order has been rejected"
            oST.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
            oST.SendMail("", "", 0)
          End If
        End If
      End If
    End If
  End Sub

#End Region


End Class

End Namespace
