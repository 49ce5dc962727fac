' Serves the credit card connector screens. Each public function takes an ASObject request,
' returns response early when initRequest fails, reads parms, runs stored procedures or SQL, fills
' data and ends with setResponse. Entries reach sptCCEntryUpdate from three places: updateLine for
' grid edits, retrieveCCStatements for bank downloads through Plaid or OFX direct connect, and
' importTransactionFile for uploaded OFX files. Later steps work on saved entries: matching,
' suggestions, marking processed, converting to vouchers, and approving or rejecting those
' vouchers. prepImport and then validateData serve the file importer, and _forAPI only changes
' what updateLine writes back.
Imports GALTEVIO.Framework
Imports System.Web
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
  ''' <summary>
  ''' Request handlers share the per-request state inherited from TransactionEntryBase (parms, data,
  ''' response, companyKey, userKey), so each call must go through initRequest before that state is
  ''' read. IValidation adds the two import hooks at the end of the class.
  ''' </summary>
  Public Class CreditCardEntry
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' When True, updateLine also copies the procedure's raw ReturnValue into
    ''' response("CCEntryKey") and data("CCEntryKey"). The grid path leaves it False and reads keys
    ''' from the keyMap instead.
    ''' </summary>
    Private _forAPI As Boolean = False

    Public Sub New()
      _forAPI = False
    End Sub

    ''' <summary>
    ''' Callers outside the grid pass True here so that each saved line reports its key directly.
    ''' </summary>
    Public Sub New(forAPI As Boolean)
      _forAPI = forAPI
    End Sub

    ''' <summary>
    ''' loadModule and getData pass these lists to packageSetup. getData then reads both session
    ''' names from data("init")("session") as fallbacks for its hide flags, so they must stay in
    ''' this list.
    ''' </summary>
    Private msSession As String = "ccc_HideClearedTransactions,ccc_HideCreditTransactions"
    Private msRights As String = "adminUserSettings,prjExpenseCompletedTask"
    Private msPrefs As String = "UseClass,RequireItems,UseGLCompany,RequireGLCompany,UseOffice,RequireOffice,UseDepartment,RequireDepartment,UseTasks,RequireTasks,RequireGLAccounts,RequireClasses,DefaultExpenseAccountFromItem,UseExpenseTypeClassOnVoucher,HideExpenseReportItems"

    ''' <summary>
    ''' Needs the purch_usecreditcardconnect right. Package setup and WebDAV setup run only while
    ''' loaded("loaded") is false, but the connector account table is queried again on every call.
    ''' </summary>
    Public Function loadModule(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      If Not hasRight("purch_usecreditcardconnect") Then
        Return setResponseAccessDenied()
      End If

      If (Not loaded("loaded")) Then

        packageSetup(data, msSession, msRights, msPrefs, "creditCardConnector|unMatchedCharges|editProjects")

        WebDAVUtils.initWebdav(companyKey, userKey, data, 0) 'ADD WEBDAV SUPPORT

      End If

      'LOAD PROJECTS
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)

      ' The rows for the user's connector accounts are returned under the name accts, whether or
      ' not this is the first load.
      addTable(d.ExecuteDataTable("sptGLAccountGetConnectorAccounts"), "accts")

      Return setResponse()
    End Function


    ''' <summary>
    ''' A blank VendorKey becomes "0", which skips the query and returns Overhead 0. OverrideNull
    ''' turns a missing or null column into 0, so an unknown vendor gives 0 as well.
    ''' </summary>
    Public Function getOverHeadData(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then
        Return response
      End If
      Dim vendorKey As Long = OverrideBlank(parms("VendorKey"), "0")
      Dim sql As String
      Dim overhead As Long

      If vendorKey > 0 Then
        d.RemoveParameters()
        ' The vendor key is matched against CompanyKey, because OverheadVendor is read from the
        ' tCompany row that carries that key.
        sql = "SELECT OverheadVendor from tCompany WHERE CompanyKey = " & vendorKey
        overhead = OverrideNull(d.ExecScalar(CommandType.Text, sql), 0)
      Else
        overhead = 0
      End If

      data.Add("Overhead", overhead)
      Return setResponse()
    End Function

    ''' <summary>
    ''' Every key defaults to 0 when blank. The entry key is echoed beside the markup so the reply
    ''' can be tied to the row that asked for it.
    ''' </summary>
    Public Function getMarkup(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), "0")
      Dim itemKey As Long = OverrideBlank(parms("ItemKey"), "0")
      Dim taskKey As Long = OverrideBlank(parms("TaskKey"), "0")
      Dim ccEntryKey As Long = OverrideBlank(parms("CCEntryKey"), "0")

      data("ccEntryKey") = ccEntryKey
      data("markUp") = calcMarkup(projectKey, itemKey, taskKey, ccEntryKey)

      Return setResponse()

    End Function

    'THIS SINGLE FUNCTION WILL ACCRED A SINGLE MARKUP BY APPLYING THE RULES TO THE PROJECT KEY, ITEM KEY 
    Function calcMarkup(ByVal projectKey As Long, ByVal itemKey As Long, ByVal taskKey As Long, ByVal ccEntryKey As Long) As ASObject

      ' Zero keys are sent as 0, not NULL, and spMarkupGet decides which key takes precedence. The
      ' single row comes back as an ASObject; getData reads its Markup field for each entry.
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@ProjectKey", projectKey)
      d.AddParameter("@ItemKey", itemKey)
      d.AddParameter("@TaskKey", taskKey)
      d.AddParameter("@CCEntryKey", ccEntryKey)

      Return getASObjectFromDataRow(d.ExecuteDataRow("spMarkupGet"))

    End Function

    ''' <summary>
    ''' Checks access to the GL account before any read. It then loads the account, the entry list
    ''' with its four companion tables, a markup for each entry and the attachments, all into one
    ''' response.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim accountKey As Long = OverrideBlank(parms("GLAccountKey"), "0")

      If Not checkAccess("tGLAccount", accountKey) Then
        Return setResponseAccessDenied()
      End If

      packageSetup(data, msSession, msRights, msPrefs, "creditCardConnector")

      d.RemoveParameters()
      d.AddParameter("@GLAccountKey", accountKey)
      data("glAccount") = d.ExecuteASObject("sptGLAccountGet")

      'GET CC ENTRIES
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@GLAccountKey", accountKey)
      ' Precedence is the request parameter, then the saved session value, then 0. For example, a
      ' blank parameter with a session value of 1 sends 1, and if both are blank it sends 0.
      d.AddParameter("@HideClearedTransactions", OverrideBlank(parms("HideClearedTransactions"), OverrideBlank(data("init")("session")("ccc_HideClearedTransactions"), 0, ""), ""))
      d.AddParameter("@HideCreditTransactions", OverrideBlank(parms("HideCreditTransactions"), OverrideBlank(data("init")("session")("ccc_HideCreditTransactions"), 0, ""), ""))
      d.AddParameter("@StartDate", DBValue(parms("StartDate")))
      d.AddParameter("@EndDate", DBValue(parms("EndDate")))

      ' The result sets are read by position: 0 holds entries, 1 unmatched charges, and 2 to 4 the
      ' project, invoice and order splits. The procedure must keep returning them in that order.
      Dim ds As DataSet = d.ExecuteDataset("sptCCEntryGetList")

      If ds.Tables(0).Rows.Count <> 0 Then
        Dim projectKey, itemKey, taskKey, ccEntryKey As Long
        ' calcMarkup runs once per row, so a list of 200 entries costs 200 extra procedure calls.
        ' data("markUp") is overwritten each time and ends up holding the last row's result, while
        ' each row's Markup column gets its own value.
        For index = 0 To ds.Tables(0).Rows.Count - 1
          projectKey = OverrideBlank(ds.Tables(0).Rows(index)("ProjectKey"), 0, "")
          itemKey = OverrideBlank(ds.Tables(0).Rows(index)("ItemKey"), 0, "")
          taskKey = OverrideBlank(ds.Tables(0).Rows(index)("TaskKey"), 0, "")
          ccEntryKey = OverrideBlank(ds.Tables(0).Rows(index)("CCEntryKey"), 0, "")
          data("markUp") = calcMarkup(projectKey, itemKey, taskKey, ccEntryKey)
          ds.Tables(0).Rows(index)("Markup") = data("markUp")("Markup")
        Next
      End If

      'DECIDES WHICH VIEW OF ENTRIES TO SHOW REGARDING EXPENSE REPORT ITMES
      Dim session As AppSession = New AppSession("user", userKey)
      Dim settings As ASObject = session.getSettings(userKey, "creditCardConnector")
      ' A setting of 1 sends every row. Any other value, including 0, goes through the filter
      ' below.
      Dim showExpenseReportItems As Short = CType(settings("creditCardConnector")("ShowExpenseReportItems"), Short)

      If showExpenseReportItems = 1 Then
        data.Add("entries", ds.Tables(0))
      Else
        Dim dv As DataView = New DataView(ds.Tables(0))
        ' Rows with ItemType 3 are dropped. Without the IS NULL clause, rows that have no item
        ' type would drop out too, because a comparison against null does not pass the filter.
        dv.RowFilter = "ItemType <> 3 OR ItemType IS NULL"

        data.Add("entries", dv.ToTable)
      End If

      data.Add("unMatchedCharges", ds.Tables(1))
      data.Add("splitProjects", ds.Tables(2))
      data.Add("splitInvoices", ds.Tables(3))
      data.Add("splitOrders", ds.Tables(4))

      'GET ATTACHMENTS
      d.RemoveParameters()
      d.AddParameter("@GLAccountKey", accountKey)
      ' The attachments key is added only when the Populated check passes, so the client has to
      ' allow for it being absent.
      dt = d.ExecuteDataTable("sptCCEntryLoadAttachments")

      If d.Populated() Then
        data.Add("attachments", dt)
      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Repeats the attachment step of getData, with the same account access check, so attachments
    ''' can be refreshed without reloading the entry list.
    ''' </summary>
    Public Function getAttachments(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim accountKey As Long = OverrideBlank(parms("GLAccountKey"), "0")

      If Not checkAccess("tGLAccount", accountKey) Then
        Return setResponseAccessDenied()
      End If

      'GET ATTACHMENTS
      d.RemoveParameters()
      d.AddParameter("@GLAccountKey", accountKey)
      dt = d.ExecuteDataTable("sptCCEntryLoadAttachments")

      If d.Populated() Then
        data.Add("attachments", dt)
      End If

      Return setResponse()

    End Function

    Public Function getOpenOrders(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim options As ASObject = parms("options")

      ' Every filter comes from the nested options object, not from parms directly. Numeric keys
      ' default to 0, and text filters default to empty before DBValue wraps them.
      Dim voucherKey As Long = OverrideBlank(options("VoucherKey"), 0, "")
      Dim vendorKey As Long = OverrideBlank(options("VendorKey"), 0, "")
      Dim gLCompanyKey As Long = OverrideBlank(options("GLCompanyKey"), 0, "")
      Dim poNum As String = OverrideBlank(options("PurchaseOrderNumber"), "")
      Dim currencyID As String = OverrideBlank(options("CurrencyID"), "")
      Dim startDate As String = OverrideBlank(options("StartDate"), "")
      Dim endDate As String = OverrideBlank(options("EndDate"), "")
      ' A blank POKind becomes -1. Only a positive kind adds ApplyDateRangeToDetails, so with
      ' POKind 2 the date range is also applied to PO details, while -1 or 0 leaves that parameter
      ' out.
      Dim poKind As Long = OverrideBlank(options("POKind"), -1, "")
      Dim projectNumber As String = OverrideBlank(options("ProjectNumber"), "")

      d.RemoveParameters()
      d.AddParameter("@VendorKey", vendorKey)
      d.AddParameter("@PurchaseOrderNumber", DBValue(poNum))
      d.AddParameter("@ProjectNumber", DBValue(projectNumber))
      d.AddParameter("@GLCompanyKey", gLCompanyKey)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@CheckGLCompanyMap", 1)
      d.AddParameter("@CurrencyID", currencyID)
      d.AddParameter("@StartDate", DBValue(startDate))
      d.AddParameter("@EndDate", DBValue(endDate))
      d.AddParameter("@POKind", poKind)

      If poKind > 0 Then
        d.AddParameter("@ApplyDateRangeToDetails", 1)
      End If

      dt = d.ExecuteDataTable("sptCCEntryGetPOList")

      data.Add("openOrders", dt)
      Return setResponse()

    End Function

    ''' <summary>
    ''' Looks up one entry by the bank's transaction ID within the current company. The row is added
    ''' as is, so a missing entry puts Nothing under ccEntry.
    ''' </summary>
    Public Function getCCEntryByFITID(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim fitId As String = OverrideBlank(parms("FITID"), "") 'Financial Institution Transaction ID

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@FITID", DBValue(fitId))
      Dim dr As DataRow = d.ExecuteDataRow("sptCCEntryGetByFITID")

      data.Add("ccEntry", dr)
      Return setResponse()

    End Function


    'HANDLES SINGLE ENTRY OBJECT
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

      ' Only initializes the request and returns the standard response; it makes no database call.
      ' Entry deletions go through deleteMultiple.
      If Not initRequest(request) Then
        Return response
      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' updateData hands this to updateDM as the delete callback. It makes no database calls.
    ''' </summary>
    Public Sub deleteLine(ByVal item As ASObject)
    End Sub

    'handles multiple entry objects
    Public Function deleteMultiple(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      ' All keys pass the access check before any delete runs, so one denied key stops the whole
      ' batch with nothing removed.
      Dim aList As Array = parms("CCEntryKeys")
      Dim entryKey As Long
      For Each entryKey In aList
        If Not checkAccess("tCCEntry", entryKey) Then
          Return setResponseAccessDenied()
        End If
      Next
      Try
        ' Each key is deleted on its own. A -1 result adds an error naming that key and the loop
        ' moves on, while an exception ends the loop but keeps the deletions already made.
        For Each entryKey In aList
          d.RemoveParameters()
          d.AddParameter("@CCEntryKey", entryKey)
          d.ExecNonQuery("sptCCEntryDelete")
          ' Only -1 has a message. Any other negative code adds no error.
          If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
              Case -1
                appendError("Trasnaction has already been processed.", entryKey)
            End Select
          End If
        Next
      Catch ex As Exception
        appendError(ex.Message)
      End Try

      Return setResponse()

    End Function

    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      ' Access to every updated and every deleted line is checked before updateDM writes anything,
      ' so a single denied key leaves all lines unsaved. Inserted items are not checked here
      ' because they have no key yet.
      Dim dataManager As DataManager = New DataManager(parms("lines"))
      For Each item As ASObject In dataManager.updatedItems
        Dim entryKey As Long = item("CCEntryKey")
        If Not checkAccess("tCCEntry", entryKey) Then
          Return setResponseAccessDenied()
        End If
      Next

      For Each item As ASObject In dataManager.deletedItems
        Dim entryKey As Long = item("CCEntryKey")
        If Not checkAccess("tCCEntry", entryKey) Then
          Return setResponseAccessDenied()
        End If
      Next

      'join table array is named the same as the grid identifier for that join table data
      response("keyMap") = updateDM(dataManager, "lines", "CCEntryKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)

      ' Runs once after all lines, not once per line.
      realTimeNotification(companyKey, userKey, "CCEntry")

      Return setResponse()

    End Function

    ''' <summary>
    ''' Runs two existence checks against the reference number and returns 1 in ccEntryDuplicate or
    ''' voucherDuplicate when a match is found. Both queries skip the entry itself and anything on
    ''' the same GL account, so only matches on other card accounts count.
    ''' </summary>
    Public Function checkForDupes(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim chargeRefNum As String = parms("chargeRefNum")
      Dim ccEntryKey As Long = parms("ccEntryKey")
      Dim gLAccountKey As Long = parms("glAccountKey")

      ' first check to see if any cc entries have a matching charge ref num
      d.RemoveParameters()
      d.AddParameter("@CCEntryKey", OverrideBlank(ccEntryKey, 0, ""))
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@ChargeRefNum", chargeRefNum)
      d.AddParameter("@GLAccountKey", gLAccountKey)

      ' The case-sensitive collation makes "ab12" and "AB12" different numbers, so only exact-case
      ' matches are duplicates.
      Dim sql As String = " Select 1 FROM tCCEntry (nolock)"
      sql &= " WHERE CompanyKey = @CompanyKey"
      sql &= " And ChargeRefNum = @ChargeRefNum COLLATE Latin1_General_CS_AS"
      sql &= " And CCEntryKey <> @CCEntryKey"
      sql &= " And GLAccountKey <> @GLAccountKey"

      Dim ccEntryDuplicate As Long = d.ExecScalar(CommandType.Text, sql)
      data.Add("ccEntryDuplicate", ccEntryDuplicate)

      ' then check to see if any vouchers have a matching invoice number

      d.RemoveParameters()
      d.AddParameter("@CCEntryKey", OverrideBlank(ccEntryKey, 0, ""))
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@ChargeRefNum", chargeRefNum)
      d.AddParameter("@GLAccountKey", gLAccountKey)

      ' Only vouchers flagged CreditCard = 1 are compared, by InvoiceNumber. Their AP account
      ' stands in for the entry's GL account in the exclusion.
      sql = " Select 1 FROM tVoucher (nolock)"
      sql &= " WHERE CompanyKey = @CompanyKey"
      sql &= " And InvoiceNumber = @ChargeRefNum COLLATE Latin1_General_CS_AS"
      sql &= " And ISNULL(CreditCard,0) = 1"
      sql &= " And CCEntryKey <> @CCEntryKey"
      sql &= " And APAccountKey <> @GLAccountKey"

      Dim voucherDuplicate As Long = d.ExecScalar(CommandType.Text, sql)
      data.Add("voucherDuplicate", voucherDuplicate)

      Return setResponse()

    End Function


    'ALSO HANDLES SINGLE ENTRY OBJECT
    Private Function updateLine(ByVal item As ASObject) As Long

      ' The split arrays are taken from the whole request, not from the item. Each split carries
      ' the CCEntryKey it belongs to, and only splits matching this line's incoming key are
      ' written below.
      Dim projectSplits As Array = parms("lines")("projectSplits")
      Dim voucherSplits As Array = parms("lines")("voucherSplits")
      Dim orderSplits As Array = parms("lines")("orderSplits")
      Dim ccEntryKey As Long = OverrideBlank(item("CCEntryKey"), 0, "")
      ' lineKey keeps the key the client sent (0 for a new line), while ccEntryKey becomes the
      ' saved key. For example, a new line whose insert returns 512 gets its splits tagged
      ' CCEntryKey 0 inserted under 512.
      Dim lineKey As Long = ccEntryKey
      Dim sql As String
      Dim s As Object
      Dim projectKey, entryKey, voucherKey, poDetailKey As Long
      Dim session As AppSession = New AppSession("user", userKey)
      Dim settings As ASObject = session.getSettings(userKey, "creditCardConnector")
      ' NumberOfDigits comes from the user's creditCardConnector settings and is passed below as
      ' NumberOfDigitsToCheck, with 20 as the OverrideBlank fallback.
      Dim numberOfDigits As Short = CType(settings("creditCardConnector")("NumberOfDigits"), Short)

      Try
        d.RemoveParameters()
        d.AddParameter("@CCEntryKey", OverrideBlank(item("CCEntryKey"), 0, ""))
        d.AddParameter("@CompanyKey", companyKey)
        ' Optional foreign keys go through OverrideBlank to 0 and then DBValue with 0 as its
        ' second argument. Flags such as Overhead, Billable and Receipt only go through
        ' OverrideBlank and are sent as 0 or the given value.
        d.AddParameter("@GLAccountKey", DBValue(OverrideBlank(item("GLAccountKey"), 0, ""), 0))
        d.AddParameter("@ProjectKey", DBValue(OverrideBlank(item("ProjectKey"), 0, ""), 0))
        d.AddParameter("@VendorKey", DBValue(OverrideBlank(item("VendorKey"), 0, ""), 0))
        d.AddParameter("@ItemKey", DBValue(OverrideBlank(item("ItemKey"), 0, ""), 0))
        d.AddParameter("@ChargedByKey", DBValue(OverrideBlank(item("ChargedByKey"), 0, ""), 0))
        d.AddParameter("@VoucherKey", DBValue(OverrideBlank(item("VoucherKey"), 0, ""), 0))
        d.AddParameter("@TaskKey", DBValue(OverrideBlank(item("TaskKey"), 0, ""), 0))
        ' Money amounts pass 2 as the fourth OverrideBlank argument. Split markups, quantities and
        ' unit values further down pass 4.
        d.AddParameter("@Amount", OverrideBlank(item("Amount"), 0.0, "", 2))
        d.AddParameter("@TransactionDate", DBValue(item("TransactionDate")))
        d.AddParameter("@FITID", item("FITID"))
        d.AddParameter("@ChargeRefNum", item("ChargeRefNum"))
        d.AddParameter("@PayeeName", OverrideBlank(item("PayeeName")))
        d.AddParameter("@Memo", OverrideBlank(item("Memo")))
        d.AddParameter("@Comment", OverrideBlank(item("Comment")))

        'new columns
        d.AddParameter("@TransactionPostedDate", DBValue(item("TransactionPostedDate"))) 'when the cc charge posts, not the actual charge date, also could be time component as well
        d.AddParameter("@TransactionAccountID", OverrideBlank(item("TransactionAccountID")))
        d.AddParameter("@TransactionType", item("TransactionType")) 'debit/credit/other

        d.AddParameter("@OfficeKey", DBValue(OverrideBlank(item("OfficeKey"), 0, ""), 0))
        d.AddParameter("@GLCompanyKey", DBValue(OverrideBlank(item("GLCompanyKey"), 0, ""), 0))
        d.AddParameter("@DepartmentKey", DBValue(OverrideBlank(item("DepartmentKey"), 0, ""), 0))
        d.AddParameter("@ExpenseAccountKey", DBValue(OverrideBlank(item("ExpenseAccountKey"), 0, ""), 0))
        d.AddParameter("@Overhead", OverrideBlank(item("Overhead"), 0, ""))
        d.AddParameter("@ClassKey", DBValue(OverrideBlank(item("ClassKey"), 0, ""), 0))
        d.AddParameter("@SalesTaxKey", DBValue(OverrideBlank(item("SalesTaxKey"), 0, ""), 0))
        d.AddParameter("@SalesTax2Key", DBValue(OverrideBlank(item("SalesTax2Key"), 0, ""), 0))
        d.AddParameter("@SalesTaxAmount", OverrideBlank(item("SalesTaxAmount"), 0.0, "", 2))
        d.AddParameter("@SalesTax2Amount", OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2))
        d.AddParameter("@SplitProjects", OverrideBlank(item("SplitProjects"), 0, ""))
        d.AddParameter("@SplitVouchers", OverrideBlank(item("SplitVouchers"), 0, ""))
        d.AddParameter("@Billable", OverrideBlank(item("Billable"), 0, ""))
        d.AddParameter("@Receipt", OverrideBlank(item("Receipt"), 0, ""))
        d.AddParameter("@NumberOfDigitsToCheck", OverrideBlank(numberOfDigits, 20, ""))
        d.AddParameter("@SplitOrders", OverrideBlank(item("SplitOrders"), 0, ""))

        ' The client's DatePosted field feeds the PostingDate parameter. It is a separate value
        ' from TransactionPostedDate above.
        d.AddParameter("@PostingDate", DBValue(item("DatePosted")))
        d.AddParameter("@Markup", OverrideBlank(item("Markup"), 0.0, "", 2))

        d.ExecNonQuery("sptCCEntryUpdate")

        ' A new line (incoming key 0) takes a positive ReturnValue as its key. An existing line
        ' keeps its own key, whatever the procedure returns.
        If ccEntryKey = 0 And d.ReturnValue > 0 Then
          ccEntryKey = d.ReturnValue
        End If

        ' The raw ReturnValue is written here, so in API mode a negative code such as -1 reaches
        ' the caller as the key.
        If _forAPI = True Then
          response("CCEntryKey") = d.ReturnValue
          data.Add("CCEntryKey", d.ReturnValue)
        End If

        ' -1 means another entry already uses this charge reference number. Other negative codes
        ' add no error.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -1
              appendError("A duplicate Charge Reference Number Is preventing this record from being saved.", "row", ccEntryKey, "creditCardConnector")
          End Select
        End If

        'REMOVES ALL PROJECT SPLITS
        sql = "DELETE tCCEntrySplit WHERE CCEntryKey = " & ccEntryKey
        ' Every split row of this entry is deleted first, whether it belongs to a project, voucher
        ' or order, and then rebuilt from the arrays. Any split left out of the request is
        ' therefore removed. The kinds share tCCEntrySplit and differ only in which key column is
        ' filled.
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql, True)

        ' Project splits are inserted whenever their CCEntryKey matches lineKey. Unlike voucher
        ' and order splits, they are not required to have a positive key.
        If Not IsNothing(projectSplits) Then

          For Each s In projectSplits

            projectKey = OverrideBlank(s("ProjectKey"), 0, "")
            entryKey = OverrideBlank(s("CCEntryKey"), 0, "")


            'ONLY RE-INSERTING THOSE NOT REMOVED
            If entryKey = lineKey Then
              ' The values are appended in the same order as the column list. Each optional key
              ' becomes NULL unless it is positive; for example, a blank TaskKey becomes 0 and
              ' writes NULL.
              sql = "INSERT tCCEntrySplit (CCEntryKey, ProjectKey, TaskKey, Amount, ExpenseAccountKey, GLCompanyKey, Markup, ItemKey, ShortDescription) " _
                       & " VALUES ( " & ccEntryKey & ", " & projectKey

              If OverrideBlank(s("TaskKey"), 0, "") > 0 Then
                sql += ", " & OverrideBlank(s("TaskKey"), 0, "")
              Else
                sql += ", NULL "
              End If

              sql += ", " & OverrideBlank(s("Amount"), 0.0, "", 2)

              If OverrideBlank(s("ExpenseAccountKey"), 0, "") > 0 Then
                sql += ", " & OverrideBlank(s("ExpenseAccountKey"), 0, "")
              Else
                sql += ", null "
              End If

              If OverrideBlank(s("GLCompanyKey"), 0, "") > 0 Then
                sql += ", " & OverrideBlank(s("GLCompanyKey"), 0, "")
              Else
                sql += ", null "
              End If

              sql += ", " & OverrideBlank(s("Markup"), 0.0, "", 4)

              If OverrideBlank(s("ItemKey"), 0, "") > 0 Then
                sql += ", " & OverrideBlank(s("ItemKey"), 0, "")
              Else
                sql += ", null "
              End If

              ' A non-blank description goes in as the bound @ShortDescription parameter, so
              ' "Lunch" is stored exactly as typed. A blank one is written as an empty string
              ' literal.
              If (OverrideBlank(s("ShortDescription"), "") <> "") Then
                sql += ", @ShortDescription"
              Else
                sql += ", ''"
              End If

              sql += " ) "

              ' The parameter is bound even when the SQL uses the literal instead.
              ' RemoveParameters first keeps values from the previous split out of this command.
              d.RemoveParameters()
              d.AddParameter("@ShortDescription", OverrideBlank(s("ShortDescription"), ""))
              d.ExecNonQuery(CommandType.Text, sql, True)
            End If


          Next
        End If


        ' A voucher split needs a positive VoucherKey and only stores the voucher key and amount
        ' against the entry.
        If Not IsNothing(voucherSplits) Then

          For Each s In voucherSplits

            voucherKey = OverrideBlank(s("VoucherKey"), 0, "")
            entryKey = OverrideBlank(s("CCEntryKey"), 0, "")

            'ONLY RE-INSERTING THOSE NOT REMOVED
            If voucherKey > 0 And entryKey = lineKey Then
              sql = "INSERT tCCEntrySplit (CCEntryKey, VoucherKey, Amount) " _
                    & "VALUES (" & ccEntryKey _
                    & ", " & voucherKey _
                    & ", " & OverrideBlank(s("Amount"), 0.0, "", 2) _
                    & " ) "

              d.ExecNonQuery(CommandType.Text, sql, True)
            End If


          Next
        End If


        If Not IsNothing(orderSplits) Then

          For Each s In orderSplits

            poDetailKey = OverrideBlank(s("PurchaseOrderDetailKey"), 0, "")
            entryKey = OverrideBlank(s("CCEntryKey"), 0, "")


            'ONLY RE-INSERTING THOSE NOT REMOVED
            If poDetailKey > 0 And entryKey = lineKey Then
              ' Order splits store ten columns: the PO detail key, 2-place amounts for Amount and
              ' GrossAmount, 4-place Quantity, UnitCost, Markup, Commission and UnitRate, and
              ' LastVoucher defaulting to 0.
              sql = "INSERT tCCEntrySplit (CCEntryKey, PurchaseOrderDetailKey, Amount, Quantity, UnitCost, Markup, Commission " _
                 & ", GrossAmount , UnitRate, LastVoucher ) " _
                 & " VALUES(" & ccEntryKey _
                 & ", " & poDetailKey _
                 & ", " & OverrideBlank(s("Amount"), 0.0, "", 2)
              sql &= ", " & OverrideBlank(s("Quantity"), 0.0, "", 4)
              sql &= ", " & OverrideBlank(s("UnitCost"), 0.0, "", 4)
              sql &= ", " & OverrideBlank(s("Markup"), 0.0, "", 4)
              sql &= ", " & OverrideBlank(s("Commission"), 0.0, "", 4)
              sql &= ", " & OverrideBlank(s("GrossAmount"), 0.0, "", 2)
              sql &= ", " & OverrideBlank(s("UnitRate"), 0.0, "", 4)
              sql &= ", " & OverrideBlank(s("LastVoucher"), 0, "")

              sql += " ) "

              d.ExecNonQuery(CommandType.Text, sql, True)
            End If


          Next
        End If

      Catch ex As Exception
        ' The message is tagged "row". Execution still reaches the return, so updateDM receives
        ' whatever key had been set when the error happened.
        appendError(ex.Message, "row")
      End Try

      ' The key handed back to updateDM is the new key for an insert and the original key for an
      ' update.
      Return ccEntryKey

    End Function

    ''' <summary>
    ''' Downloads card transactions by one of two routes. If the account has a Plaid link, Plaid
    ''' downloads the transactions and the function returns. Otherwise it connects by OFX using the
    ''' account's stored bank details and decrypted credentials, and saves each transaction through
    ''' sptCCEntryUpdate.
    ''' </summary>
    Public Function retrieveCCStatements(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim accountKey As Long = OverrideBlank(parms("GLAccountKey"), 0, "")

      If Not checkAccess("tGLAccount", accountKey) Then
        Return setResponseAccessDenied()
      End If

      Dim errorOccurred As Boolean = False
      Dim sql As String

      Dim ccs As New nsoftware.InEBank.Ccstatement
      ccs.RuntimeLicense = "YOUR_RUNTIME_LICENSE"
      ' The unique name is used only to name the OFX dump file written when an exception occurs.
      Dim temp As Object = UniqueName(companyKey.ToString())
      Dim tempFile As String = temp

      Try

        sql = "  Select pal.PlaidAccountKey As PlaidAccountKey, gla.* FROM tCompany c (nolock) "
        sql &= " INNER JOIN tGLAccount gla (nolock) On gla.CompanyKey = c.CompanyKey "
        sql &= " INNER JOIN tPlaidAccountLink pal (nolock) On pal.GLAccountKey = gla.GLAccountKey"
        sql &= " WHERE gla.GLAccountKey = " & accountKey
        d.RemoveParameters()

        dt = d.ExecuteDataTable(CommandType.Text, sql)

        ' Any link row selects the Plaid route. Each linked row downloads on its own; errors are
        ' collected and the loop continues, and the OFX route below is skipped.
        If dt.Rows.Count > 0 Then 'PLAIDCONNECT

          Dim plaidConnect As PlaidConnect = New PlaidConnect("")
          Dim resDetails As PlaidResponse = New PlaidResponse(Nothing)

          Dim drr As DataRow
          For Each drr In dt.Rows
            resDetails = plaidConnect.downloadCCTransactions(companyKey, accountKey, OverrideNull(drr("PlaidAccountKey"), 0), 60)
            If resDetails.hasError Then
              appendError(resDetails.errorMessage)
            End If
          Next

          Return setResponse()

        End If

        sql = "  Select gla.* FROM tCompany c (nolock) "
        sql &= " INNER JOIN tGLAccount gla (nolock) On gla.CompanyKey = c.CompanyKey "
        sql &= " WHERE gla.GLAccountKey = " & accountKey
        d.RemoveParameters()

        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

        ' A missing account row ends the call at once. The four checks that follow each add their
        ' own error, so the user sees every missing field together before the connection is
        ' skipped.
        If dr Is Nothing Then
          appendError("Unable To retrieve information from database.", "row")
          Return setResponse()
        End If

        If OverrideNull(dr("FIOrg")).Length = 0 Then
          appendError("There was no financial organization specified", "row")
          errorOccurred = True
        End If

        If OverrideNull(dr("CreditCardNumber")).Length = 0 Then
          appendError("Missing the Credit Card Number.", "row")
          errorOccurred = True
        End If

        If OverrideNull(dr("CreditCardLogin")).Length = 0 Then
          appendError("Missing the Credit Card Login.", "row")
          errorOccurred = True
        End If

        If OverrideNull(dr("CreditCardPassword")).Length = 0 Then
          appendError("Missing the Credit Card Password.", "row")
          errorOccurred = True
        End If

        Dim gLCompanyKey As Long = 0
        Dim chargedByKey As Long = 0

        sql = "Select glau.*, u.GLCompanyKey FROM tGLAccountUser glau (nolock) INNER JOIN tUser u (nolock) On glau.UserKey = u.UserKey WHERE glau.GLAccountKey = " & accountKey.ToString
        d.RemoveParameters()

        Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)

        ' A ChargedBy user and GL company are set only when exactly one user is assigned to the
        ' account. With none or several, both stay 0 and go out through DBValue with 0.
        If (d.Populated) Then
          If dv.Count = 1 Then
            chargedByKey = OverrideNull(dv(0)("UserKey"), 0)
            gLCompanyKey = OverrideNull(dv(0)("GLCompanyKey"), 0)
          End If
        End If

        If Not errorOccurred Then

          ' companyKey is replaced with the account's own company for the inserts that follow.
          companyKey = OverrideNull(dr("CompanyKey"), 0)

          ccs.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")

          ccs.OFXAppId = "QWIN"
          ccs.OFXAppVersion = "2300"
          ccs.FIUrl = OverrideNull(dr("FIUrl"))
          ccs.FIId = OverrideNull(dr("FIID"))
          ccs.FIOrganization = OverrideNull(dr("FIOrg"))
          ' The card number, login and password are stored encrypted and are only decrypted here,
          ' just before they are handed to the statement component.
          ccs.CardNumber = Decrypt(OverrideNull(dr("CreditCardNumber")))

          'USER INFO
          ccs.OFXUser = Decrypt(OverrideNull(dr("CreditCardLogin")))

          ccs.OFXPassword = Decrypt(OverrideNull(dr("CreditCardPassword")))

          ' The comparison uses ToLower, so any casing of "development" in InstallLocation turns
          ' on the OFX log file.
          If (OverrideBlank(GetAppSetting("InstallLocation")).ToLower = "development") Then
            ccs.Config("OFXLog=C:\\evrebex\\ofxlog.txt")
          End If

          ' GetStatement sends the request. The transaction count goes back as TranCount even when
          ' it is 0.
          ccs.GetStatement()
          data("TranCount") = ccs.Transactions.Count

          If ccs.Transactions.Count <> 0 Then

            Dim session As AppSession = New AppSession("user", userKey)
            Dim settings As ASObject = session.getSettings(userKey, "creditCardConnector")
            Dim numberOfDigits As Short = CType(settings("creditCardConnector")("NumberOfDigits"), Short)

            For tranCount = 0 To ccs.Transactions.Count - 1

              d.RemoveParameters()
              d.AddParameter("@CCEntryKey", DBNull.Value)
              d.AddParameter("@CompanyKey", companyKey)
              d.AddParameter("@GLAccountKey", accountKey)
              d.AddParameter("@ProjectKey", DBNull.Value)
              d.AddParameter("@VendorKey", DBNull.Value)
              d.AddParameter("@ItemKey", DBNull.Value)
              d.AddParameter("@VoucherKey", DBNull.Value)
              d.AddParameter("@TaskKey", DBNull.Value)

              d.AddParameter("@ChargedByKey", DBValue(chargedByKey, 0))
              ' Amounts are negated, so an OFX charge of -12.50 is stored as 12.50 and a payment
              ' of 100.00 as -100.00, the same sign rule prepImport applies to credits.
              d.AddParameter("@Amount", ccs.Transactions(tranCount).Amount * -1)
              ' TransactionDate falls back to the posted date when the transaction has no date,
              ' and PayeeName falls back to the memo.
              d.AddParameter("@TransactionDate", OverrideBlank(ccs.Transactions(tranCount).Date, ccs.Transactions(tranCount).DatePosted))
              d.AddParameter("@FITID", ccs.Transactions(tranCount).FITID)
              d.AddParameter("@PayeeName", OverrideBlank(ccs.Transactions(tranCount).PayeeName, ccs.Transactions(tranCount).Memo))

              d.AddParameter("@Memo", ccs.Transactions(tranCount).Memo)

              'new columns
              d.AddParameter("@TransactionPostedDate", ccs.Transactions(tranCount).DatePosted)
              ' The account ID recorded on each entry is the decrypted card number set on the
              ' component above.
              d.AddParameter("@TransactionAccountID", ccs.CardNumber)
              d.AddParameter("@TransactionType", ccs.Transactions(tranCount).TypeDescription)  'debit/credit/other

              d.AddParameter("@OfficeKey", DBNull.Value)
              d.AddParameter("@GLCompanyKey", DBValue(gLCompanyKey, 0))
              d.AddParameter("@DepartmentKey", DBNull.Value)
              d.AddParameter("@ExpenseAccountKey", DBNull.Value)
              d.AddParameter("@NumberOfDigitsToCheck", OverrideBlank(numberOfDigits, 20, ""))

              ' ReturnValue is not checked here, so rows the procedure refuses add no error and
              ' the loop carries on.
              d.ExecNonQuery("sptCCEntryUpdate")

            Next

          End If

        End If

      Catch ex As Exception

        ' The inner Try writes the received OFX data to report_files/<name>.html. Any failure
        ' there is ignored so the original exception is still reported, together with the relative
        ' path of that page.
        Try
          ccs.WriteOFXDataFile(EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & tempFile & ".html")
        Catch
        End Try

        appendError(ex.Message, "exceptionMessage")
        appendError("report_files/" & tempFile & ".html", "errorPage")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Imports an OFX file already placed under report_files into the chosen card account. It
    ''' checks the account type, parses the file, compares each transaction's CCACCTTO account ID
    ''' with the statement's card number, and then either files every row under this account or
    ''' routes rows through account links. Refusal codes from sptCCEntryUpdate are summed into
    ''' numeric error codes.
    ''' </summary>
    Public Function importTransactionFile(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then
        Return response
      End If

      Dim glAccountKey As Long = OverrideBlank(parms("glAccountKey"), 0, "")
      If Not checkAccess("tGLAccount", glAccountKey) Then
        Return setResponseAccessDenied()
      End If

      Dim fileName As String = OverrideBlank(parms("file"), "") ' Name of file for OFX parsing.  

      Dim accountRowCC As DataRow
      Dim accountNumber As String = ""
      Dim accountKey As Long
      Dim entryStatusCount As Collections.Hashtable = New Hashtable() ' Counts of entries the update refused, by return code.
      Dim shortAccountNumber As String = ""
      accountRowCC = f.GetAccountRow(glAccountKey) ' May return Nothing
      If Not accountRowCC Is Nothing Then
        accountNumber = OverrideNull(accountRowCC("CreditCardNumber"))
      Else
        ' Errors here are numeric code strings tagged "row". -4000 is also used further down for
        ' procedure return code -2.
        appendError("-4000", "row")
        Return setResponse()
      End If


      ' Error if not a CC
      Dim deliveryOption As Long = OverrideNull(accountRowCC("CCDeliveryOption"), 0)
      If deliveryOption > 0 Then
        appendError("-4006", "row") ' Regular account, not CC
        Return setResponse()
      End If


      If (accountNumber.Length > 0) Then
        shortAccountNumber = Decrypt(accountNumber) ' This is the ID we compare with what's in the file.
      End If

      ' Import file and parse it.
      Dim ofxReport As nsoftware.InEBank.Ccstatement = New nsoftware.InEBank.Ccstatement
      ofxReport.RuntimeLicense = "YOUR_RUNTIME_LICENSE"

      Dim ccAcct, orgAcct As String ' Credit card account number from the statement ...
      Dim intuBID As String ' Intuit BID
      Dim org As String ' Organization ID

      Dim fileFullPath As String = HttpContext.Current.Server.MapPath("~/report_files") ' path
      ' An empty resolved path counts as a rejected file name, which stops the import with -4002,
      ' the same code used for a file the parser cannot read.
      Dim resolvedFullPath As String = ResolveUnderRoot(fileFullPath, fileName)
      If resolvedFullPath.Length = 0 Then
        appendError("-4002", "row")
        Return setResponse()
      End If

      Try
        ofxReport.ReadOFXDataFile(resolvedFullPath)
      Catch ex As Exception
        appendError("-4002", "row")
        Return setResponse()
      End Try


      ' Get the FI ID and account number, that's how we decide if it belongs to this account.
      ccAcct = OverrideBlank(ofxReport.CardNumber)
      orgAcct = OverrideBlank(ofxReport.FIId) ' MSFT / MONEY statements in particular do not particularly require FI ID.
      org = OverrideBlank(ofxReport.FIOrganization)
      intuBID = String.Empty

      ' Raw-text fallbacks apply only when the parser left FID or ORG empty, while INTU.BID is
      ' always read from the text. The capture stops at '<' or a line break, so "<FID>1234" and
      ' "<FID>1234</FID>" both give "1234". Any read error is swallowed and the values stay as
      ' they were.
      Try
        Dim fileContent As String = File.ReadAllText(resolvedFullPath)

        If orgAcct.Length = 0 Then
          Dim orgAcctMatch As Match = Regex.Match(fileContent, "<FID>\s*([^<\r\n]+)", RegexOptions.IgnoreCase)
          If orgAcctMatch.Success Then
            orgAcct = orgAcctMatch.Groups(1).Value.Trim()
          End If
        End If

        If org.Length = 0 Then
          Dim orgMatch As Match = Regex.Match(fileContent, "<ORG>\s*([^<\r\n]+)", RegexOptions.IgnoreCase)
          If orgMatch.Success Then
            org = orgMatch.Groups(1).Value.Trim()
          End If
        End If

        Dim intuBIDMatch As Match = Regex.Match(fileContent, "<INTU\.BID>\s*([^<\r\n]+)", RegexOptions.IgnoreCase)
        If intuBIDMatch.Success Then
          intuBID = intuBIDMatch.Groups(1).Value.Trim()
        End If

      Catch ex As Exception
        'Don't break anything here, just skip trying to get the FID and credit card account number from the file.
      End Try

      ' With no resolver, loading a transaction aggregate does not fetch any external DTD or
      ' entity.
      Dim ofxElement As New XmlDocument()
      ofxElement.XmlResolver = Nothing
      ' There is one slot per transaction for the CCACCTTO ACCTID, or an empty string when there
      ' is none. With zero transactions the bound is -1 and the array is empty.
      Dim rowAggregateCC(ofxReport.Transactions.Count - 1) As String
      Dim transaction As String
      Dim exceptionOccurred As Boolean = False
      Dim transactionCount As Integer

      For transactionCount = 0 To ofxReport.Transactions.Count - 1

        transaction = String.Empty
        ' Each aggregate is parsed as XML, and the first element's CCACCTTO child supplies ACCTID.
        ' Parse failures or a missing node leave the slot empty.
        If ofxReport.Transactions(transactionCount).Aggregate.Length > 0 Then

          Try
            ofxElement.LoadXml(ofxReport.Transactions(transactionCount).Aggregate)
            Dim xmlNodeOFX As XmlNode = ofxElement.FirstChild
            Dim xmlNodeCC As XmlNode = xmlNodeOFX.SelectSingleNode("CCACCTTO")
            transaction = DBSafe(XMLGetNodeValue(xmlNodeCC, "ACCTID"))
          Catch ex As Exception
          End Try
        End If

        rowAggregateCC(transactionCount) = transaction
        ' A single transaction whose ID is present and differs from the statement's card number
        ' switches the whole file to per-row account linking. For example, a statement card ending
        ' 9876 with one row carrying 5555 sets the flag.
        If (transaction.Length > 0 AndAlso ccAcct.Length > 0 AndAlso Not transaction = ccAcct) Then
          exceptionOccurred = True
        End If

      Next

      ' When no row disagrees, the last four characters of the file's card and of the stored
      ' decrypted number must match. Ending 1234 against 4321 returns -4003 and imports nothing.
      If Not exceptionOccurred Then
        If (ccAcct.Length > 0 And shortAccountNumber.Length > 0) Then
          If (Not Microsoft.VisualBasic.Right(ccAcct, 4) = Microsoft.VisualBasic.Right(shortAccountNumber, 4)) Then
            appendError("-4003", "row")
            Return setResponse()
          End If
        End If
      End If

      Dim session As AppSession = New AppSession("user", userKey)
      Dim settings As ASObject = session.getSettings(userKey, "creditCardConnector")
      Dim numberOfDigitsToCheck As Short = CType(settings("creditCardConnector")("NumberOfDigits"), Short)
      Dim creditCard As String = String.Empty

      Dim rowCheckFailed As Boolean = False

      ' Each row starts out aimed at the selected account and its stored card number; the branches
      ' below may redirect it.
      For transactionCount = 0 To ofxReport.Transactions.Count - 1

        ' First record ID (if appicable).  If the credit cards don't match, pass the one from the file.
        accountKey = glAccountKey
        creditCard = accountNumber

        ' In linking mode a row uses its own ID, or else the statement's card number. With
        ' neither, or when sptOFXGLAccountLinkGet returns no positive key, the row is skipped and
        ' -4007 is reported at the end.
        If exceptionOccurred Then
          Dim row As String = rowAggregateCC(transactionCount)
          If row.Length = 0 Then
            row = ccAcct
          End If
          If row.Length = 0 Then
            rowCheckFailed = True
            Continue For
          End If
          d.RemoveParameters()
          d.AddParameter("@CompanyKey", companyKey)
          d.AddParameter("@FID", orgAcct)
          d.AddParameter("@IntuBid", intuBID)
          d.AddParameter("@CCACCTTO", row)
          d.AddParameter("@Org", org)
          d.ExecNonQuery("sptOFXGLAccountLinkGet")

          If d.ReturnValue > 0 Then
            accountKey = d.ReturnValue
            Dim drAcct As DataRow = f.GetAccountRow(accountKey)
            If (Not drAcct Is Nothing) Then
              creditCard = OverrideNull(drAcct("CreditCardNumber"))
            Else
              ' Just default to setting the account number since this was linked.
              creditCard = row
            End If
          Else
            rowCheckFailed = True
            Continue For
          End If
        Else
          ' Without linking, a row that has its own ID is compared by last four digits against
          ' every company account of type 23. The last matching account wins, and a failed lookup
          ' keeps the default account.
          If (rowAggregateCC(transactionCount).Length > 0) Then

            Try

              Dim query As String = "SELECT GLAccountKey, CreditCardNumber FROM tGLAccount (nolock) WHERE AccountType = 23 And CompanyKey = " & companyKey.ToString()
              d.RemoveParameters()

              dt = d.ExecuteDataTable(CommandType.Text, query)

              For Each dr As DataRow In dt.Rows
                If Microsoft.VisualBasic.Right(rowAggregateCC(transactionCount), 4) = Microsoft.VisualBasic.Right(Decrypt(OverrideNull(dr("CreditCardNumber"))), 4) Then
                  accountKey = dr("GLAccountKey")
                  ' The stored column value is used, just as on the default path. The decrypted
                  ' form is used only for the comparison.
                  creditCard = dr("CreditCardNumber")
                End If
              Next

            Catch ex As Exception
            End Try

          End If
        End If

        d.RemoveParameters()
        d.AddParameter("@CCEntryKey", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLAccountKey", accountKey)
        d.AddParameter("@ProjectKey", DBNull.Value)
        d.AddParameter("@VendorKey", DBNull.Value)
        d.AddParameter("@ItemKey", DBNull.Value)
        d.AddParameter("@VoucherKey", DBNull.Value)
        d.AddParameter("@TaskKey", DBNull.Value)

        d.AddParameter("@ChargedByKey", DBNull.Value)
        ' The sign is flipped here too. ChargedBy and GL company stay NULL for file imports,
        ' unlike the direct download.
        d.AddParameter("@Amount", ofxReport.Transactions(transactionCount).Amount * -1)
        d.AddParameter("@TransactionDate", OverrideBlank(ofxReport.Transactions(transactionCount).Date, ofxReport.Transactions(transactionCount).DatePosted))
        d.AddParameter("@FITID", ofxReport.Transactions(transactionCount).FITID)
        d.AddParameter("@PayeeName", ofxReport.Transactions(transactionCount).PayeeName)
        d.AddParameter("@Memo", ofxReport.Transactions(transactionCount).Memo)

        'new columns
        d.AddParameter("@TransactionPostedDate", ofxReport.Transactions(transactionCount).DatePosted)
        d.AddParameter("@TransactionAccountID", creditCard)
        d.AddParameter("@TransactionType", ofxReport.Transactions(transactionCount).TypeDescription)  'debit/credit/other

        d.AddParameter("@OfficeKey", DBNull.Value)
        d.AddParameter("@GLCompanyKey", DBNull.Value)
        d.AddParameter("@DepartmentKey", DBNull.Value)
        d.AddParameter("@ExpenseAccountKey", DBNull.Value)
        d.AddParameter("@NumberOfDigitsToCheck", OverrideBlank(numberOfDigitsToCheck, 20, ""))

        d.ExecNonQuery("sptCCEntryUpdate")

        ' Return codes -1 and -2 are counted under the keys "1" and "2"; any other negative code
        ' is neither counted nor reported.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -2
              If entryStatusCount.ContainsKey("2") Then
                entryStatusCount("2") += 1
              Else
                entryStatusCount.Add("2", 1)
              End If
            Case -1
              If entryStatusCount.ContainsKey("1") Then
                entryStatusCount("1") += 1
              Else
                entryStatusCount.Add("1", 1)
              End If
          End Select
          Continue For
        End If

      Next

      ' Rows counted as -1 are compared with the full transaction count, skipped rows included.
      ' Ten rows all returning -1 give -4004, while three of ten give -4005.
      If entryStatusCount.ContainsKey("1") Then
        If entryStatusCount.Item("1") = ofxReport.Transactions.Count Then
          appendError("-4004", "row")
        Else
          appendError("-4005", "row")
        End If
      End If

      If entryStatusCount.ContainsKey("2") Then
        appendError("-4000", "row")
      End If

      If rowCheckFailed Then
        appendError("-4007", "row")
      End If

      Return setResponse()

    End Function

    Public Function markAsProcessed(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then
        Return response
      End If

      ' Keys are handled one at a time with no access check. -2 and -1 each have their own
      ' message, a notification goes out after every key, and an exception stops the keys that
      ' remain.
      Dim aList As Array = parms("CCEntryKeys")
      Try
        For Each entryKey As Long In aList
          d.RemoveParameters()
          d.AddParameter("@CCEntryKey", entryKey)
          d.ExecNonQuery("sptCCEntryMarkAsProcessed")
          If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
              Case -2
                appendError("Trasnaction has already been processed.", entryKey)
              Case -1
                appendError("Invalid Credit Card entry.", entryKey)
            End Select
          End If

          realTimeNotification(companyKey, userKey, "CCEntry")

        Next

      Catch ex As Exception
        appendError(ex.Message)
      End Try

      Return setResponse()

    End Function

    Public Function matchEntryToVoucher(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then
        Return response
      End If

      ' Blank keys are sent as 0. Procedure codes -2 and -1 are reported as -3002 and -3001
      ' against the voucher key.
      Dim ccEntryKey As Long = OverrideBlank(parms("CCEntryKey"), 0, "")
      Dim VoucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
      Try

        d.RemoveParameters()
        d.AddParameter("@CCEntryKey", ccEntryKey)
        d.AddParameter("@VoucherKey", VoucherKey)

        d.ExecNonQuery("sptCCEntryUpdateMatch")

        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -2
              appendError(-3002, "row", VoucherKey, "creditCardConnector")
            Case -1
              appendError(-3001, "row", VoucherKey, "creditCardConnector")
          End Select
        End If

      Catch ex As Exception
        appendError(ex.Message, "row")
      End Try
      Return setResponse()

    End Function

    Public Function markUnmatchedAsProcessed(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then
        Return response
      End If

      Dim sql As String = ""

      ' Only a positive voucher key runs the update, and only while the voucher's CCEntryKey is
      ' NULL. The 0 it writes marks the voucher as processed without a match, and a voucher
      ' already matched is left alone.
      Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
      If voucherKey > 0 Then
        sql = "UPDATE tVoucher SET CCEntryKey = 0 WHERE VoucherKey = " & voucherKey.ToString & " And CCEntryKey Is NULL And CompanyKey = @CompanyKey"
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, sql, True)
      End If

      Return setResponse()

    End Function

    Public Function getSuggestions(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      ' Suggestions are added in input order, one per key, so list index i answers CCEntryKeys(i).
      ' An exception keeps the suggestions key out of data.
      Dim aList As Array = parms("CCEntryKeys")

      Dim list As ArrayList = New ArrayList()

      Try
        For Each entryKey As Long In aList
          d.RemoveParameters()
          d.AddParameter("@CCEntryKey", entryKey)
          list.Add(getASObjectFromDataRow(d.ExecuteDataRow("sptCCEntryFindSuggestion")))
        Next

        data.Add("suggestions", list)
      Catch ex As Exception
        appendError(ex.Message)
      End Try

      Return setResponse()
    End Function

    Public Function createVoucherFromCCEntry(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      Dim aList As Array = parms("lines")
      Dim field As ASObject

      ' Each entry is added to the keyMap, mapped to itself, before conversion, so failed entries
      ' are listed as well. A negative return is reported as that code on the entry's row;
      ' otherwise the new voucher key goes to addIdentity.
      Dim keyMap As KeyMap = New KeyMap()
      Dim ccEntryKey As Long

      Try
        For Each field In aList

          ccEntryKey = OverrideBlank(field("CCEntryKey"), 0, "")

          keyMap.addKey("items", ccEntryKey, ccEntryKey)

          d.RemoveParameters()
          d.AddParameter("@CCEntryKey", ccEntryKey)
          d.AddParameter("@PostingDate", DBValue(field("DatePosted")))
          d.AddParameter("@CreatedByKey", userKey)
          d.AddParameter("@Markup", DBValue(field("Markup")))

          d.ExecNonQuery("sptVoucherConvertFromCCEntry")

          If d.ReturnValue < 0 Then
            appendError(d.ReturnValue, "row", OverrideBlank(field("CCEntryKey"), 0, ""), "creditCardConnector")
          Else
            addIdentity(d.ReturnValue)
          End If

        Next

        ' Both notifications are sent once after the loop and are skipped if an exception ended
        ' it.
        realTimeNotification(companyKey, userKey, "CCEntry")
        realTimeNotification(companyKey, userKey, "voucherUpdated")

      Catch ex As Exception
        appendError(ex.Message)
      End Try

      response("keyMap") = keyMap.getList
      Return setResponse()

    End Function

    Public Function searchVouchers(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If
      ' Lists unapplied credit card vouchers, since CreditCard is fixed at 1. A blank VoucherKey
      ' is sent as 0 rather than through DBValue, unlike the other filters.
      Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@CreditCard", 1)
      d.AddParameter("@GLCompanyKey", DBValue(OverrideBlank(parms("GLCompanyKey"), 0, ""), 0))
      d.AddParameter("@VoucherKey", voucherKey)
      d.AddParameter("@VendorKey", DBValue(OverrideBlank(parms("VendorKey"), 0, ""), 0))
      d.AddParameter("@InvoiceNumber", DBValue(OverrideBlank(parms("InvoiceNumber"), "")))
      d.AddParameter("@StartDate", DBValue(OverrideBlank(parms("StartDate"), "")))
      d.AddParameter("@EndDate", DBValue(OverrideBlank(parms("EndDate"), "")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@CurrencyID", DBValue(OverrideBlank(parms("CurrencyID"), "")))
      addTable(d.ExecuteDataTable("sptVoucherCCGetUnappliedList"), "vouchers")

      Return setResponse()

    End Function

    Public Function approve(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If

      ' Sets status 4 and logs an event. Invoice number and vendor ID stay empty when the voucher
      ' row is missing, and ApprovalComments is returned empty.
      Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
      Dim approvalComments As String = OverrideBlank(parms("ApprovalComments"), "")
      Dim invoiceNumber As String = ""
      Dim vendorId As String = ""

      d.RemoveParameters()
      d.AddParameter("@VoucherKey", voucherKey)
      Dim drVoucher As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
      If Not IsNothing(drVoucher) Then
        invoiceNumber = OverrideNull(drVoucher.Item("InvoiceNumber"), "")
        vendorId = OverrideNull(drVoucher.Item("VendorID"), "")
      End If

      d.RemoveParameters()
      d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
      d.AddParameter("@Status", SqlDbType.SmallInt, 4)
      ' The date comes from ToShortDateString, so its text format follows the server's current
      ' culture.
      d.AddParameter("@ApprovedDate", Now.ToShortDateString)
      d.AddParameter("@UserKey", SqlDbType.Int, userKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.ExecNonQuery("sptVoucherUpdateStatus")

      Dim status As Integer = 4 'Approved

      f.LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, "Approved", 0, "Credit Card Charge " & invoiceNumber & " was approved", invoiceNumber, vendorId, 0)

      data.Add("status", status)
      data.Add("ApprovalComments", "")

      Return setResponse()

    End Function

    Public Function reject(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then
        Return response
      End If
      ' Sets status 3 with no approved date, logs the rejection, and emails the purchaser. Voucher
      ' details default to empty or 0 when the row is not found, which leaves BoughtByKey at 0.
      Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
      Dim approvalComments As String = OverrideBlank(parms("ApprovalComments"), "")

      Dim invoiceNumber As String = ""

      Dim BoughtByKey As Long
      Dim APAccountNameOriginal As String = ""
      Dim VoucherTotal As Double
      Dim InvoiceDate As String = ""
      Dim vendorId As String = ""

      d.RemoveParameters()
      d.AddParameter("@VoucherKey", voucherKey)
      Dim drVoucher As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
      If Not IsNothing(drVoucher) Then
        BoughtByKey = OverrideNull(drVoucher.Item("BoughtByKey"), 0)
        invoiceNumber = OverrideNull(drVoucher.Item("InvoiceNumber"), "")
        APAccountNameOriginal = OverrideNull(drVoucher.Item("APAccountName"), "")
        VoucherTotal = OverrideNull(drVoucher.Item("VoucherTotal"), 0.0, 2)
        InvoiceDate = OverrideNull(drVoucher.Item("InvoiceDate"), "")
        vendorId = OverrideNull(drVoucher.Item("VendorID"), "")
      End If

      Dim BoughtByEmail As String = ""
      Dim dr As DataRow = f.GetUserRow(BoughtByKey)
      If (Not IsNothing(dr)) Then
        BoughtByEmail = OverrideNull(dr("Email"), "")
      End If

      Dim userEmail As String = ""
      dr = f.GetUserRow(userKey)
      If (Not IsNothing(dr)) Then
        userEmail = OverrideNull(dr("Email"), "")
      End If

      d.RemoveParameters()
      d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
      d.AddParameter("@Status", SqlDbType.SmallInt, 3) 'Rejected
      d.AddParameter("@ApprovedDate", DBNull.Value)
      d.AddParameter("@UserKey", SqlDbType.Int, userKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.ExecNonQuery("sptVoucherUpdateStatus")

      ' Comments are appended only when present, so "Wrong project" gives "... was rejected with
      ' comments: Wrong project".
      f.LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, "Rejected", 0, "Credit Card Charge " & invoiceNumber & " was rejected" & IIf(approvalComments.Length > 0, " with comments: " & approvalComments, ""), invoiceNumber, vendorId, 0)


      ' Send the initiator a message.  Probably should only do this in certain circumstanes or if "notauto" = "true"
      Dim smtpNotification As GALTEVIO.Framework.SMTP = New GALTEVIO.Framework.SMTP(companyKey)
      ' No mail is sent when the purchaser has no email or is the user doing the rejecting.
      If BoughtByEmail.Length > 0 Then
        If BoughtByEmail <> userEmail Then
          Dim body As String = "Your credit card charge has been rejected.<br>"
          If invoiceNumber.Length > 0 Then
            body &= "<b>Reference:</b> " & invoiceNumber & "<br>"
          End If
          body &= "<b>Credit Card:</b> " & APAccountNameOriginal & "<br>"
          body &= "<b>Amount:</b> " & u.FormatCurrency(VoucherTotal, culture, 2) & "<br>"
          body &= "<b>Date:</b> " & u.FormatDate(InvoiceDate, culture, 0) & "<br>"
          ' Line breaks in the comments become <br> so they show in the HTML body.
          body &= "<b>Comments:</b> " & Replace(OverrideNull(approvalComments), vbCrLf, "<br>")
          With smtpNotification
            .Subject = "Your credit card charge has been rejected"
            .AddTo(OverrideNull(BoughtByEmail))
            .From = userEmail
            .SetHTMLBody(body)
            .SendIndividual = True
            .SendMail("", "", 0, False, 0, True)
          End With
        End If
      End If

      Dim status As Integer = 3
      data.Add("status", status)
      data.Add("ApprovalComments", approvalComments)

      Return setResponse()

    End Function

    'this occurs when importing - trying to validate ...
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

      ' Prepares one import row. It resolves keys, checks lengths, finds an expense account,
      ' normalizes the transaction type and sign, and handles FITID, then returns true only when
      ' no row errors were added. The importer calls validateData after this.
      Dim expenseAcctKey As Long = 0

      Dim cFunctions As New GALTEVIO.Framework.Functions()
      Dim appSession As New GALTEVIO.Framework.DBSession()
      appSession.Load("user", userKey)

      With validation
        ' The GL account must resolve as a credit card account type.
        .setEntityKey("GLAccountKey", cFunctions.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), GALTEVIO.Framework.GLAccountType.CreditCardAccount, False, -1, .userKey))
        .validLength("FITID", 100)

        ' validate the following fields as currency
        .validNumber("Amount", 0, False)

        ' validate the following fields as String
        .validLength("PayeeName", 100)
        .validLength("TransactionType", 50)
        .validLength("Memo", 2000)

        .setEntityKey("ItemKey", cFunctions.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.All, -1))
        Dim GLCompanyKey As Long = cFunctions.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
        .setEntityKey("GLCompanyKey", GLCompanyKey)

        'Try it first w/ Expense Type as the GL Account Type
        expenseAcctKey = cFunctions.ValidGLAccount(.companyKey, .getFieldValue("ExpenseAccountKey"), GLAccountType.ExpenseType, , , , GLCompanyKey)

        ' Each fallback runs only when the previous lookup returned 0: first the expense-type
        ' account scoped to the row's GL company, then cost of goods sold, then expense, with no
        ' company scope.
        If (expenseAcctKey = 0) Then
          'Try it again w/ Cost of Goods Sold as the GL Account Type
          expenseAcctKey = cFunctions.ValidGLAccount(.companyKey, .getFieldValue("ExpenseAccountKey"), GLAccountType.CostOfGoodsSold)
          If (expenseAcctKey = 0) Then
            'Try it one final time w/ Expense as the GL Account Type
            expenseAcctKey = cFunctions.ValidGLAccount(.companyKey, .getFieldValue("ExpenseAccountKey"), GLAccountType.Expense)
          End If
        End If

        Dim defaultExpenseAccountFromItem As Boolean = cFunctions.GetPreference(.companyKey, "DefaultExpenseAccountFromItem")
        ' The item's expense account is used only when the lookups ended at -1 and the company
        ' preference is on; a null item value gives 0.
        If (expenseAcctKey = -1 And defaultExpenseAccountFromItem) Then
          Dim itemKey As Long = OverrideBlank(.getFieldValue("ItemKey"), 0, "")
          If (itemKey > 0) Then
            Dim drItem As DataRow = cFunctions.GetItemRow(itemKey)
            If (Not IsNothing(drItem)) Then
              expenseAcctKey = OverrideNull(drItem("ExpenseAccountKey"), 0)
            End If
          End If
        End If

        .setEntityKey("ExpenseAccountKey", expenseAcctKey)
        ' Every imported row is marked billable, whatever the file holds.
        .setFieldValue("Billable", 1)
        .setEntityKey("ChargedByKey", cFunctions.validUser(.companyKey, .getFieldValue("ChargedBy"), UserType.All, -1, 0))

        ' When the file has no posted date column, today's date is written in the user's culture.
        ' Otherwise the given value must pass date validation.
        If (Not .columnExists("TransactionPostedDate")) Then
          .setFieldValue("TransactionPostedDate", ToSystemDate(getSQLDate(Now, False), "", appSession.Culture))
        Else
          .validDate("TransactionPostedDate")
        End If

        Dim transType As String

        ' An empty result means the type is not recognized. A recognized value is replaced by the
        ' normalized name returned.
        transType = cFunctions.validCCTransType(.getFieldValue("TransactionType"))
        If transType = "" Then
          .addRowError("The value '" & .getFieldValue("TransactionType") & "' in field " & .getFriendlyFieldName("TransactionType") & " must either be Debit, Credit, Payment or FI Fee.")
        Else
          .setFieldValue("TransactionType", transType)
        End If

        ' Credits and payments are negated, so a Credit row of 25 is stored as -25, matching the
        ' sign convention used by the OFX paths.
        If .getFieldValue("TransactionType") = "Credit" Or .getFieldValue("TransactionType") = "Payment" Then
          .setFieldValue("Amount", CType(.getFieldValue("Amount"), Double) * -1)
        End If

        ' A missing FITID gets a new GUID. Outside update mode, an existing entry with the same
        ' FITID is deleted if it has no voucher yet, or the row is rejected if it does; only the
        ' first match is checked.
        If .row.Item("FITID") Is Nothing Then
          .setFieldValue("FITID", System.Guid.NewGuid().ToString())
        Else
          If .required("FITID") Then
            If Not OverrideBlank(.getFieldValue("_updateMode"), False, "") Then
              d.RemoveParameters()
              d.AddParameter("@FITID", .getFieldValue("FITID"))
              dt = d.ExecuteDataTable(CommandType.Text, "SELECT ISNULL(CCVoucherKey, 0) AS CCVoucherKey, CCEntryKey FROM tCCEntry (nolock) WHERE CompanyKey = " & .companyKey.ToString & " AND FITID = @FITID")
              If d.Populated Then
                If CLng(dt.Rows(0).Item("CCVoucherKey")) = 0 Then
                  d.RemoveParameters()
                  d.ExecNonQuery(CommandType.Text, "DELETE tCCEntry WHERE CCEntryKey = " & dt.Rows(0).Item("CCEntryKey"), True)
                Else
                  .addRowError("An entry with this FITID (bank transaction ID) already exists and has been processed.")
                End If
              End If
            End If
          End If
        End If

        ' The charge reference number copies the FITID, so checkForDupes compares bank transaction
        ' IDs for imported rows.
        .setFieldValue("ChargeRefNum", .getFieldValue("FITID"))

      End With

      Return validation.rowErrorsExist = False
    End Function

    'this is called after the prepImport and occurs in the file importer
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
      ' Runs after prepImport, so checks such as TransactionPostedDate see the values prepImport
      ' filled in.
      With validation
        .required("GLAccountKey")
        .required("Amount")
        .required("PayeeName")
        .required("TransactionType")
        .required("TransactionPostedDate")
      End With

      Return validation.rowErrorsExist = False
    End Function


  End Class

End Namespace
