' Server-side request handlers and a web page for purchasing data, all working through a shared
' `db` helper whose parameter list is cleared before each stored procedure or SQL call. The
' `Voucher` handlers unpack request parameters, fetch the vendor and open media orders into named
' response tables, and refresh rollups for projects tied to selected purchase orders. The
' `po_detailtax_pu` page reads sales tax keys from the query string and builds option markup for
' an available list and a selected list. `MiscCost` loads, saves and deletes misc cost rows, maps
' negative stored procedure return codes to row errors, and validates imported rows through
' `IValidation`.
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Purchasing
Partial Public Class Voucher
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

  ''' <summary>
  ''' Gathers the purchase order keys of the selected rows into a comma list seeded with "0", so the
  ''' IN clause is never empty. For example, orders 12 and 15 give "0,12,15". The keys are
  ''' concatenated straight into the SQL text. Each distinct project found on those orders' detail
  ''' lines then gets one rollup call.
  ''' </summary>
  Private Sub projectRollup(ByVal selectedItems As Array)
    Dim projectList As String = "0"
    Dim projectKey As Int64
    Dim sql As String = ""
    For Each dr As Object In selectedItems
      projectList = projectList & "," & OverrideBlank(dr("PurchaseOrderKey"), 0, "")
    Next dr
    sql = "select distinct ProjectKey from tPurchaseOrderDetail (nolock) where ProjectKey is not null and PurchaseOrderKey in (" & projectList & ")"
    db.RemoveParameters()
    Dim ov As DataView = db.ExecuteDataView(CommandType.Text, sql)
    If db.Populated Then
      For Each av As Object In ov
        projectKey = OverrideBlank(av("ProjectKey"), 0, "")
        ' Parameters must be cleared on every pass because the same `db` object is reused for each
        ' project's call.
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        db.AddParameter("@TranType", 5)
        db.AddParameter("@BaseRollup", 1)
        db.AddParameter("@Approved", 1)
        db.AddParameter("@Unbilled", 1)
        db.AddParameter("@WriteOff", 1)
        db.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdate")
      Next av
    End If
  End Sub
  ''' <summary>
  ''' Returns early with the response prepared by `InitRequest` when it fails. The "companyMedia"
  ''' table is added only when the procedure returned rows.
  ''' </summary>
  Public Function getCompanyMedia(ByVal request As ASObject) As ASObject
    If InitRequest(request) = False Then Return response
    Dim companyMediaKey As Int64 = OverrideBlank(parms("CompanyMediaKey"), 0, "")
    db.RemoveParameters()
    db.AddParameter("@CompanyMediaKey", companyMediaKey)
    dt = db.ExecuteDataTable("sptCompanyMediaGet")
    If db.Populated Then
      addTable(dt, "companyMedia")
    End If
    Return (setResponse())
  End Function
  ''' <summary>
  ''' Shared by all three media handlers below, and it reads the class-level `userKey`. The open
  ''' order list is queried only when `mediaKind` is 1. For any other kind, no query runs and the
  ''' class-level `dt` field is returned as it currently stands.
  ''' </summary>
  Private Function mediaGetOpenOrders(ByVal vendorKey As Int64, ByVal companyMediaKey As Int64, ByVal mediaKind As Integer, ByVal GLCompanyKey As Int64, ByVal currencyID As String, Optional ByVal purchaseOrderNumber As String = "") As DataTable
    db.RemoveParameters()
    db.AddParameter("@VendorKey", vendorKey)
    db.AddParameter("@CompanyMediaKey", companyMediaKey)
    db.AddParameter("@PurchaseOrderNumber", DBValue(purchaseOrderNumber))
    ' The project number filter is always sent as NULL here. The purchase order number is passed
    ' through `DBValue`.
    db.AddParameter("@ProjectNumber", DBNull.Value)
    db.AddParameter("@GLCompanyKey", GLCompanyKey)
    db.AddParameter("@UserKey", userKey)
    db.AddParameter("@CheckGLCompanyMap", 1)
    db.AddParameter("@CurrencyID", currencyID)
    If mediaKind = 1 Then
      dt = db.ExecuteDataTable("sptVoucherDetailGetIOList")
    End If
    Return dt
  End Function

  ''' <summary>
  ''' Unlike the two handlers below, this one falls back to a `MediaKind` of 1 when the parameter is
  ''' blank. That means a request without the parameter still gets the open order list.
  ''' </summary>
  Public Function mediaGetOpenOrders(ByVal request As ASObject) As ASObject
    If InitRequest(request) = False Then Return response
    Dim vendorKey As Int64 = OverrideBlank(parms("VendorKey"), 0, "")
    Dim GLCompanyKey As Int64 = OverrideBlank(parms("GLCompanyKey"), 0, "")
    Dim purchaseOrderNumber As String = OverrideBlank(parms("PurchaseOrderNumber"), "")
    Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
    Dim companyMediaKey As Int64 = OverrideBlank(parms("CompanyMediaKey"), 0, "")
    Dim mediaKind As Integer = OverrideBlank(parms("MediaKind"), 1, "")
    addTable(mediaGetOpenOrders(vendorKey, companyMediaKey, mediaKind, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders")
    Return (setResponse())
  End Function
  Public Function mediaGetVendor(ByVal request As ASObject) As ASObject
    If InitRequest(request) = False Then Return response
    Dim vendorKey As Int64 = OverrideBlank(parms("VendorKey"), 0, "")
    Dim GLCompanyKey As Int64 = OverrideBlank(parms("GLCompanyKey"), 0, "")
    Dim purchaseOrderNumber As String = OverrideBlank(parms("PurchaseOrderNumber"), "")
    Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
    Dim companyMediaKey As Int64 = OverrideBlank(parms("CompanyMediaKey"), 0, "")
    ' `MediaKind` falls back to 0 here, so a request that omits it gets the vendor table but no
    ' open order query.
    Dim mediaKind As Integer = OverrideBlank(parms("MediaKind"), 0, "")
    Dim defaultCurrencyFromVendor As Boolean = False
    mediaGetVendor(vendorKey, GLCompanyKey, currencyID, purchaseOrderNumber, defaultCurrencyFromVendor, companyMediaKey, mediaKind)

    Return (setResponse())
  End Function
  ''' <summary>
  ''' The vendor is looked up through `sptCompanyGet` using the vendor key as the company key. The
  ''' "vendor" and "openOrders" tables are added only when the vendor exists. The results reach the
  ''' client through tables added to the response, not through the return value.
  ''' </summary>
  Private Function mediaGetVendor(ByVal vendorKey As Int64, ByVal GLCompanyKey As Int64, ByVal currencyID As String,
                                  ByVal purchaseOrderNumber As String, ByVal defaultCurrencyFromVendor As Boolean, ByVal companyMediaKey As Int64, _
                                  ByVal mediaKind As Integer) As ASObject
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", vendorKey)
    dt = db.ExecuteDataTable("sptCompanyGet")
    If db.Populated Then
      ' When requested, the vendor's own currency replaces the one passed in, before the open
      ' orders are filtered by it.
      If (defaultCurrencyFromVendor = True) Then
        currencyID = OverrideBlank(dt.Rows(0).Item("CurrencyID"), "")
      End If
      addTable(dt, "vendor")
      addTable(mediaGetOpenOrders(vendorKey, companyMediaKey, mediaKind, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders")
    End If
  End Function
  Public Function mediaHeaderChangeGLCompany(ByVal request As ASObject) As ASObject
    If InitRequest(request) = False Then Return response
    Dim vendorKey As Int64 = OverrideBlank(parms("VendorKey"), 0, "")
    Dim GLCompanyKey As Int64 = OverrideBlank(parms("GLCompanyKey"), 0, "")
    Dim purchaseOrderNumber As String = OverrideBlank(parms("PurchaseOrderNumber"), "")
    Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
    Dim companyMediaKey As Int64 = OverrideBlank(parms("CompanyMediaKey"), 0, "")
    Dim mediaKind As Integer = OverrideBlank(parms("MediaKind"), 0, "")

    mediaHeaderChangeGLCompany(vendorKey, GLCompanyKey, currencyID, purchaseOrderNumber, companyMediaKey, mediaKind)

    Return (setResponse())
  End Function
  ''' <summary>
  ''' Re-reads the open orders after the GL company changes. `mediaKind` arrives as a Long here and
  ''' follows the same rule: only a value of 1 triggers the query.
  ''' </summary>
  Private Function mediaHeaderChangeGLCompany(ByVal vendorKey As Int64, ByVal GLCompanyKey As Int64, ByVal currencyID As String, ByVal purchaseOrderNumber As String, ByVal companyMediaKey As Int64, _
                                  ByVal mediaKind As Long) As ASObject
    addTable(mediaGetOpenOrders(vendorKey, companyMediaKey, mediaKind, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders")
  End Function
End Class
End Namespace

Namespace Purchasing
''' <summary>
''' A popup page for choosing additional sales taxes. The primary and secondary tax keys are
''' excluded from the available list, and the pipe-separated selected keys are rendered as options.
''' </summary>
Public Class po_detailtax_pu
	Inherits GALTEVIO.Framework.Page

  Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
  Protected mlSalesTaxKey As Long
  Protected mlSalesTax2Key As Long
  ''' <summary>
  ''' Pipe-separated list of sales tax keys, for example "4|7". It is also echoed back to the page
  ''' through `AddField`.
  ''' </summary>
  Protected msSalesTaxKeys As String
  Protected msSalesTaxNames As String

  ''' <summary>
  ''' Filled only by `AvailableDD`. `SelectedDD` reuses it and overwrites its `RowFilter`, so
  ''' `AvailableDD` has to run first whenever selected keys are present.
  ''' </summary>
  Dim dv As DataView

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub
  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object
#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    DualModeQS = True
    InitPage()

    ' Missing keys default to 0, which still produces valid numeric filter text in `AvailableDD`.
    mlSalesTaxKey = OverrideBlank(Request("SalesTaxKey"), 0, "")
    mlSalesTax2Key = OverrideBlank(Request("SalesTax2Key"), 0, "")
    msSalesTaxKeys = OverrideBlank(Request("SalesTaxKeys"), "")

    AddField("SalesTaxKeys", msSalesTaxKeys)
  End Sub

	protected function AvailableDD() as string
		
		' All taxes for the company are fetched with `@Active` as NULL. Active-only filtering is
		' done afterwards on the view, so the same rows can serve `SelectedDD`.
		db.RemoveParameters()
		db.AddParameter("@CompanyKey",s.CompanyKey)
		db.AddParameter("@Active",system.DBNull.Value)
		dv = db.ExecuteDataView("sptSalesTaxGetList")
		' With a primary key of 3 and no secondary key, the filter reads "Active = 1 AND
		' SalesTaxKey <> 3 AND SalesTaxKey <> 0".
		dv.RowFilter = "Active = 1 AND SalesTaxKey <> " & mlSalesTaxKey & " AND SalesTaxKey <> " & mlSalesTax2Key
		
    return DDBuildDropDown(dv, "SalesTaxName", "SalesTaxKey", false)
	end function

	''' <summary>
	''' Builds option markup from the keys in `msSalesTaxKeys`. Names are looked up in `dv` with no
	''' Active condition, so inactive taxes that were already selected still show their names.
	''' </summary>
	protected function SelectedDD() as string
		Dim sKeys() as string
    
		Dim intId as Integer
		Dim lSalesTaxKey as Long
		Dim strResult as string = ""
    Dim strSelectedTax as String = ""

    If(msSalesTaxKeys.Length = 0) Then
      Return ""
    End If

    sKeys = Split(msSalesTaxKeys, "|")
    
    for intId = 0 To sKeys.GetUpperBound(0)
      ' Entries that are not whole numbers, such as an empty piece from "4||7", are skipped.
      If Not Long.TryParse(sKeys(intId), lSalesTaxKey) Then
        Continue For
      End If
      ' Replacing the filter on each pass narrows `dv` to the one tax being rendered.
      dv.RowFilter = "SalesTaxKey = " & lSalesTaxKey.ToString()
      strSelectedTax = ""
      If dv.Count > 0 Then
        strSelectedTax = OverrideNull(dv(0)("SalesTaxName"), "")
      End If

      If(Len(strSelectedTax) > 0) Then
        strResult &= "<option value='" & lSalesTaxKey.ToString() & "'>" & strSelectedTax
      End If
      strResult &= "</option>"
    Next
			
    return strResult
	end function
End Class
End Namespace

Namespace Purchasing
Public Class MiscCost
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Loads one misc cost row into "table". When a project key is given, it also returns the project
  ''' row. An exchange rate is looked up from the project's currency only for new entries (key of 0
  ''' or less). Existing entries and projects without a currency keep the default rate of 1.
  ''' </summary>
  Public Overrides Function getData(ByVal request As ASObject) As ASObject
    If InitRequest(request, True, False) = False Then Return response
    Dim miscCostKey As Int64 = OverrideBlank(parms("MiscCostKey"), 0L, "")
    Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0L, "")
    Dim exchangeRate As Double = 1
    Dim rateHistory As Integer = 1
    ' The `False` argument and the `0, 0` arguments follow the `db` helper's own signatures, as in
    ' every call in this class.
    db.RemoveParameters(False)
    db.AddParameter("@MiscCostKey", miscCostKey, 0, 0)
    dt = db.ExecuteDataTable("sptMiscCostGet")
    addTable(dt, "table", "")
    If projectKey > 0 Then
      Dim fn As New GALTEVIO.Framework.Functions
      Dim projectRow As DataRow = fn.GetProjectRow(projectKey)
      data.Add("projectRow", projectRow)
      Dim currencyID As String = ""
      Dim glCompanyKey As Int64 = 0
      If projectRow IsNot Nothing Then
        currencyID = OverrideNull(projectRow("CurrencyID"), "")
        glCompanyKey = OverrideNull(projectRow("GLCompanyKey"), 0L)
      End If
      If currencyID.Length > 0 And miscCostKey <= 0 Then
        Dim rates As New GALTEVIO.Modules.Admin.CurrencyRates
        ' The rate is taken for today's date. `rateHistory` is passed into `getRate` and sent back
        ' to the client alongside the rate.
        exchangeRate = rates.getRate(companyKey, glCompanyKey, currencyID, Me.Today, rateHistory)
      End If
    End If
    data.Add("ExchangeRate", exchangeRate)
    data.Add("RateHistory", rateHistory)
    Return (setResponse())
  End Function

  ''' <summary>
  ''' Returns the project's GL company, currency and exchange rate. Unlike `getData`, the rate is
  ''' taken for the requested expense date, which defaults to today, and is looked up even when
  ''' editing an existing entry. An unknown project yields GL company 0, an empty currency and rate
  ''' 1.
  ''' </summary>
  Public Function getProjectDefaults(ByVal request As ASObject) As ASObject
    If InitRequest(request, True, False) = False Then Return response
    Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0L, "")
    Dim expenseDate As DateTime = OverrideBlank(parms("ExpenseDate"), Me.Today, "")
    Dim currencyID As String = ""
    Dim glCompanyKey As Int64 = 0
    Dim exchangeRate As Double = 1
    Dim rateHistory As Integer = 1
    Dim fn As New GALTEVIO.Framework.Functions
    Dim projectRow As DataRow = fn.GetProjectRow(OverrideBlank(parms("ProjectKey"), 0L, ""))
    If projectRow IsNot Nothing Then
      currencyID = OverrideNull(projectRow("CurrencyID"), "")
      glCompanyKey = OverrideNull(projectRow("GLCompanyKey"), 0L)
      If currencyID.Length > 0 Then
        Dim rates As New GALTEVIO.Modules.Admin.CurrencyRates
        exchangeRate = rates.getRate(companyKey, glCompanyKey, currencyID, expenseDate, rateHistory)
      End If
    End If
    data.Add("GLCompanyKey", glCompanyKey)
    data.Add("CurrencyID", currencyID)
    data.Add("ExchangeRate", exchangeRate)
    data.Add("RateHistory", rateHistory)
    Return (setResponse())
  End Function

  ''' <summary>
  ''' Saves one misc cost through `sptMiscCostUpdate`, whose return value is either the saved key or
  ''' a negative status code. The key starts at -9999, so a failure before the procedure returns
  ''' reports -9999 to the client as "key".
  ''' </summary>
  Public Overrides Function updateData(ByVal request As ASObject) As ASObject
    If InitRequest(request, True, False) = False Then Return response
    Dim miscItem As ASObject = CType(parms("misccost"), ASObject)
    Dim miscCostKey As Int64 = -9999
    Try
      ' A blank exchange rate defaults to 1.0. The parameter below sends it as a decimal with
      ' precision 24 and scale 7.
      Dim exchangeRate As Double = OverrideBlank(miscItem("ExchangeRate"), 1.0, "", 7)
      db.RemoveParameters(False)
      db.AddParameter("@MiscCostKey", SqlDbType.Int, 16, DBValue(miscItem("MiscCostKey")), 0, 0)
      db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(miscItem("ProjectKey")), 0, 0)
      db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(miscItem("TaskKey"), 0L), 0, 0)
      db.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, DBDateValue(miscItem("ExpenseDate"), True), 0, 0)
      db.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, DBValue(miscItem("ShortDescription")), 0, 0)
      db.AddParameter("@LongDescription", SqlDbType.VarChar, 1000, DBValue(miscItem("LongDescription")), 0, 0)
      db.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(miscItem("ItemKey"), 0L), 0, 0)
      db.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(miscItem("DepartmentKey"), 0L), 0, 0)
      db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(miscItem("ClassKey"), 0L), 0, 0)
      db.AddParameterDec("@Quantity", DBValue(miscItem("Quantity")))
      db.AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(miscItem("UnitCost")), 0, 0)
      db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBValue(miscItem("UnitDescription")), 0, 0)
      db.AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(miscItem("TotalCost")), 0, 0)
      db.AddParameter("@UnitRate", SqlDbType.Money, 16, DBValue(miscItem("UnitRate")), 0, 0)
      db.AddParameterDec("@Markup", DBValue(miscItem("Markup")))
      db.AddParameter("@Billable", SqlDbType.TinyInt, 16, miscItem("Billable"), 0, 0)
      db.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(miscItem("BillableCost")), 0, 0)
      db.AddParameter("@EnteredByKey", SqlDbType.Int, 16, userKey, 0, 0)
      db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, exchangeRate, 24, 7)
      db.ExecNonQuery("sptMiscCostUpdate")
      miscCostKey = db.ReturnValue
      If miscCostKey < 0 Then
        ' Only codes -1 to -4 produce a message. Any other negative code returns that key with no
        ' error added.
        Select Case miscCostKey
          Case -1
            appendError("This project is closed and can not have transactions edited", "row", "", "")
          Case -2
            appendError("The project is in a status that does not allow new cost transactions", "row", "", "")
          Case -3
            appendError("The transaction has been invoiced", "row", "", "")
          Case -4
            appendError("The transaction has been posted to WIP", "row", "", "")
        End Select
      ElseIf OverrideBlank(miscItem("Billed"), 0L, "") = 1 Then
        Dim sql As String = "UPDATE tMiscCost SET DateBilled = '" & DBDateValue(OverrideBlank(miscItem("DateBilled"), Date.Today, ""), False).ToString() & "', AmountBilled = " & OverrideBlank(miscItem("AmountBilled"), 0L, "") & ", InvoiceLineKey = 0 WHERE MiscCostKey = " & miscCostKey.ToString()
        db.RemoveParameters(False)
        db.ExecNonQuery(CommandType.Text, sql, True)
      End If
    Catch ex As Exception
      ' Any exception becomes a row error carrying its message instead of failing the whole
      ' request.
      appendError(ex.Message, "row", "", "")
    End Try
    response("key") = miscCostKey
    Return (setResponse())
  End Function

  ''' <summary>
  ''' Deletes through `sptMiscCostDelete` and turns negative return codes into specific row errors.
  ''' Any other negative code, and any exception, gives a generic message; the exception text is not
  ''' passed on.
  ''' </summary>
  Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
    If InitRequest(request, True, False) = False Then Return response
    Try
      Dim miscCostKey As Int64 = OverrideBlank(parms("MiscCostKey"), 0L, "")
      db.RemoveParameters(False)
      db.AddParameter("@MiscCostKey", SqlDbType.Int, 16, miscCostKey, 0, 0)
      db.ExecNonQuery("sptMiscCostDelete")
      If db.ReturnValue < 0 Then
        Select Case db.ReturnValue
          Case -1
            appendError("This Misc Cost could not be deleted because it is associated with an invoice line.", "row", "", "")
          Case -2
            appendError("This Misc Cost could not be deleted because it has been posted to the WIP.", "row", "", "")
          Case -3
            appendError("This Misc Cost could not be deleted because it is on a billing worksheet.", "row", "", "")
          Case Else
            appendError("This Misc Cost could not be deleted", "row", "", "")
        End Select
      End If
    Catch ex As Exception
      appendError("This Misc Cost could not be deleted.", "row", "", "")
    End Try
    Return (setResponse())
  End Function

  ''' <summary>
  ''' Import-time resolution for one row. The project, task, item, department and class are resolved
  ''' to keys and written back. The other fields are checked against the same limits the save
  ''' parameters use (200, 30 and 1000 characters). Missing billing details are filled in when the
  ''' row is billed. Returns False when any row error was recorded.
  ''' </summary>
  Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
    Dim fn As New GALTEVIO.Framework.Functions
    Dim restrictToGLCompany As Boolean = False
    Dim projectRow As DataRow
    With validation
      restrictToGLCompany = .s.RestrictToGLCompany
      Dim glCompanyKey As Int64 = 0
      ' The project is resolved across all active statuses for the importing user. The resulting
      ' key also drives the GL company lookup below.
      Dim projectKey As Int64 = fn.ValidProject(.s.CompanyKey, .getFieldValue("ProjectKey"), .s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.All, -1, 1, 0)
      .validDate("ExpenseDate")
      .setEntityKey("ProjectKey", projectKey, False, "")
      .setEntityKey("TaskKey", fn.ValidTask(.getFieldValue("ProjectKey", 0L), .getFieldValue("TaskKey"), GALTEVIO.Framework.TaskRestriction.Expense, -1), False, "")
      If projectKey > 0 Then
        projectRow = fn.GetProjectRow(projectKey)
        glCompanyKey = OverrideBlank(projectRow("GLCompanyKey"), 0L, "")
      End If
      ' When the session restricts to GL companies and the project has one, item validation is
      ' limited to items allowed for that GL company. Otherwise every item of the company is
      ' accepted.
      If restrictToGLCompany And glCompanyKey > 0 Then
        .setEntityKey("ItemKey", fn.ValidItemRestrict(.s.CompanyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.All, -1, glCompanyKey, 0, "transactions"), False, "")
      Else
        .setEntityKey("ItemKey", fn.ValidItem(.s.CompanyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.All, -1), False, "")
      End If
      .setEntityKey("DepartmentKey", fn.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey"), -1), False, "")
      .setEntityKey("ClassKey", fn.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey"), -1), False, "")
      .validLength("ShortDescription", 200)
      .validNumber("Quantity", 0, False)
      .validNumber("UnitCost", 0, False)
      .validLength("UnitDescription", 30)
      .validNumber("TotalCost", 0, False)
      .validBoolean("Billable", False)
      .validNumber("Markup", 0, False)
      .validNumber("UnitRate", 0, False)
      .validNumber("BillableCost", 0, False)
      .validLength("LongDescription", 1000)
      .validDate("DateBilled")
      .validNumber("AmountBilled", 0, False)
      ' The `Billed` check gets `True` as its second argument when a `DateBilled` or
      ' `AmountBilled` column is present in the import, and `False` otherwise.
      If .columnExists("DateBilled") Or .columnExists("AmountBilled") Then
        .validBoolean("Billed", True)
      Else
        .validBoolean("Billed", False)
      End If
      ' A billed row missing a billing column gets `DateBilled` set to today and `AmountBilled`
      ' copied from `BillableCost`. `updateData` later writes these values to the saved row.
      If CBool(.getFieldValue("Billed")) Then
        If Not .columnExists("DateBilled") Then .setFieldValue("DateBilled", Date.Today)
        If Not .columnExists("AmountBilled") Then .setFieldValue("AmountBilled", .getFieldValue("BillableCost", 0L))
      End If
      Return Not .rowErrorsExist
    End With
  End Function

  ''' <summary>
  ''' Enforces the fields every row needs: expense date, project and short description. Task, item,
  ''' department and class are required only when the matching session setting is on.
  ''' </summary>
  Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
    With validation
      .required("ExpenseDate")
      .required("ProjectKey")
      If .s.RequireTasks Then .required("TaskKey")
      If .s.RequireItems Then .required("ItemKey")
      If .s.RequireDepartments Then .required("DepartmentKey")
      If .s.RequireClasses Then .required("ClassKey")
      .required("ShortDescription")
      Return Not .rowErrorsExist
    End With
  End Function
End Class
End Namespace
