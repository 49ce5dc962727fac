' Serves expense reports (envelopes) and their receipt lines: it lists, loads, saves, deletes and
' copies them, moves them through submit, approve, unapprove, reject and paid states, creates
' vendor vouchers, and validates imported rows. Each public entry point first calls initRequest,
' reads its inputs from parms, and checks access through checkAccess, userCanAccessExpenseReport
' or checkExpenseApprover. It then runs stored procedures, fills data and returns through
' setResponse. A save flows from updateData to updateExpenseEnvelope and then to updateDM, which
' receives updateLine and deleteLine as handlers. Each successful state change writes an event log
' entry, raises a real-time notification through expenseReportUpdatedRTN and usually emails the
' other party. UpdateEDI chains updateData, getData and then submitForApproval or approve for
' imported reports, while prepImport and validateData check those rows beforehand.
Option Explicit On

Imports System.Data.Sql
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.DataManager

Namespace WJAPP.Modules.User
  ''' <summary>
  ''' Handles expense report requests on top of TransactionEntryBase, using the request state and
  ''' helpers it inherits; it also implements IValidation so that the import pipeline can call
  ''' prepImport and validateData on each header and detail row.
  ''' </summary>
  Public Class ExpenseReport
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Set only by the Boolean constructor. approve reads it so that a caller who is neither the
    ''' owner's approver nor the backup approver can still approve, but only when the object was
    ''' built for API use and the caller also holds billing_expenserptapproveimported.
    ''' </summary>
    Private _forAPI As Boolean = False

    ''' <summary>
    ''' Comma-separated right names passed to packageSetup on the first load in init and getData;
    ''' submitForApproval and userCanAccessExpenseReport test billingeditanyone and
    ''' billingviewallexpense from this list.
    ''' </summary>
    Dim msRights As String = "accteditanytime,billingviewallexpense,billingeditanyone,prjExpenseCompletedTask,adminUserSettings,billingeditinvoice,purch_editvoucher,useActivities"
    ''' <summary>
    ''' Comma-separated preference names packaged on the first load, next to msRights; prepImport
    ''' and validateData read RestrictToGLCompany, MultiCurrency, RequireItems and RequireTasks
    ''' separately through validation.rights.
    ''' </summary>
    Dim msPrefs As String = "UseSalesTaxOnExpenseReports,RestrictToGLCompany,UseTasks,RequireTasks,UseItems,RequireItems,AutoGenVoucherFromER,MultiCurrency,CurrencyID,UseOffice,RequireOffice,UseClass,RequireClasses,UseExpenseTypeClassOnVoucher,DefaultDetailsOnExpenseReceipt,UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments,RequireCommentsOnExpenseReports"

    ''' <summary>
    ''' Overrides the base class's action right with the expense right name below.
    ''' </summary>
    Protected Overrides ReadOnly Property actionRightID As String
      Get
        Return "billinguseexpenses"
      End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used by API callers; passing True enables the imported-approval path in approve.
    ''' </summary>
    Public Sub New(forAPI As Boolean)
      _forAPI = forAPI
    End Sub

    ''' <summary>
    ''' Builds a payload holding the envelope key and a deleted flag and raises the
    ''' "expenseReportUpdated" real-time notification for the company and the logged user.
    ''' deleteData, submitForApproval, approve, unapprove, reject and UpdateEDI call it only after
    ''' their stored procedure reports success, so listeners are never told about a change that
    ''' failed.
    ''' </summary>
    Private Sub expenseReportUpdatedRTN(expenseEnvelopeKey As Long, Optional isDeleted As Boolean = False)
      Dim u As New Utilities
      Dim RTNBody As New ASObject
      RTNBody("expenseEnvelopeKey") = expenseEnvelopeKey
      RTNBody("isDeleted") = isDeleted

      u.realTimeNotification(companyKey, loggedUserKey, "expenseReportUpdated", RTNBody)

      ' On deletion the approval notification for this envelope is also moved to the "deleted"
      ' status; other changes update that status in approve and reject instead.
      If isDeleted = True Then
        u.notificationApprovalStatusUpdate(companyKey, loggedUserKey, NotificationType.Expense, expenseEnvelopeKey, "deleted", True)
      End If
    End Sub

    ''' <summary>
    ''' Returns the list of envelopes for one user. On the first load it also packages rights,
    ''' preferences, WebDAV settings and the logged user's approver and backup approver, so the
    ''' client can tell who approves its reports.
    ''' </summary>
    Public Function init(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      If Not loaded("loaded") Then
        packageSetup(data, "", msRights, msPrefs, "expenses")
        WebDAVUtils.initWebdav(companyKey, userKey, data)

        data.Add("expenseApprover", u.OverrideBlank(permissions.user.Item("ExpenseApprover")))
        data.Add("backupApprover", u.OverrideBlank(permissions.user.Item("BackupApprover")))
        data.Add("expenseUser", userKey)
        data.Add("userKey", userKey)

      End If

      ' A blank userKey parameter falls back to the logged user. For example, with no parameter
      ' and logged user 12, the list is for user 12 and the first access test passes on ownership.
      Dim listUserKey As Long = u.OverrideBlank(parms("userKey"), userKey)
      ' Approver keys are passed as 0 because the list has no single envelope, so the first test
      ' covers only ownership and the view-all or edit-anyone rights. checkExpenseApprover then
      ' admits the listed user's approver or that approver's backup.
      If Not userCanAccessExpenseReport(listUserKey, 0L, 0L) AndAlso Not checkExpenseApprover(listUserKey) Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", listUserKey)
      dt = d.ExecuteDataTable("sptExpenseEnvelopeList")
      data.Add("expenseEnvelopes", dt)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one envelope with its receipts, attachments, latest approval activity and the
    ''' requested lookup lists. When no ExpenseEnvelopeKey is given, it first creates a blank
    ''' envelope and then loads that new one, so opening a new report always produces a saved
    ''' header.
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      If Not loaded("loaded") Then
        packageSetup(data, "", msRights, msPrefs, "expenses")
        WebDAVUtils.initWebdav(companyKey, userKey, data)

        data.Add("expenseUser", userKey)
        data.Add("userKey", userKey)
      End If

      d.RemoveParameters()
      d.AddParameter("@UserKey", userKey)
      ' The logged user's record is sent to the client as userDetails and also supplies the vendor
      ' sales-tax defaults for a new envelope. obj is reused and overwritten by the envelope
      ' record below.
      Dim obj As ASObject = d.ExecuteASObject("sptUserGet")
      If d.Populated Then
        data.Add("userDetails", obj)
      End If

      Dim hasLimitedAccess As Boolean = False
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("ExpenseEnvelopeKey"), 0L)
      Dim envelopeNumber As String = String.Empty
      If (expenseEnvelopeKey = 0) Then
        Dim defaultSalesTax As ASObject = New ASObject
        ' Only positive tax keys are copied; a blank or 0 key leaves the field out, and
        ' updateExpenseEnvelope then passes it as 0.
        If (u.OverrideBlank(obj("VendorSalesTaxKey"), 0L) > 0) Then
          defaultSalesTax("SalesTaxKey") = obj("VendorSalesTaxKey")
        End If
        If (u.OverrideBlank(obj("VendorSalesTax2Key"), 0L) > 0) Then
          defaultSalesTax("SalesTax2Key") = obj("VendorSalesTax2Key")
        End If
        ' Creates the envelope from the defaults only. updateExpenseEnvelope also reads the tax
        ' amounts and parms("lines") from this same request, and it puts the new key into
        ' response("key").
        updateExpenseEnvelope(defaultSalesTax, expenseEnvelopeKey)
        ' A failed insert leaves key 0 together with an appended -300 error, and loading then
        ' continues with key 0.
        expenseEnvelopeKey = CLng((CType(response, Hashtable))("key"))
      Else
        ' Existing envelopes go through the record-level check; a new one is covered by the
        ' ownership test below.
        If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
          Return setResponseAccessDenied()
        End If
      End If
      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      obj = d.ExecuteASObject("sptExpenseEnvelopeGet")

      ' Marks the viewer as the envelope's backup approver, so the client can limit what that
      ' viewer may do.
      If u.OverrideBlank(obj("BackupExpenseApprover"), 0L) = userKey Then
        hasLimitedAccess = True
      End If

      ' Applies to every envelope, new or existing: the caller must be the owner, the approver or
      ' the backup approver, or must hold billingeditanyone or billingviewallexpense.
      If Not userCanAccessExpenseReport(u.OverrideBlank(obj("UserKey"), 0L), u.OverrideBlank(obj("ExpenseApprover"), 0L), u.OverrideBlank(obj("BackupExpenseApprover"), 0L)) Then
        Return setResponseAccessDenied()
      End If

      If d.Populated Then
        data.Add("expenseEnvelope", obj)
        envelopeNumber = obj("EnvelopeNumber")
        data.Add("hasLimitedAccess", hasLimitedAccess)

        'Get list of status log for posted expense approval process
        If u.OverrideNull(obj("Status"), 0L) = 2 Or u.OverrideNull(obj("Status"), 0L) = 3 Or u.OverrideNull(obj("Status"), 0L) = 4 Then

          ' For status 2, 3 or 4, takes only the newest action-log row among Approved, Rejected,
          ' Submitted and Vendor Invoice Created, ordered by ActionDate descending. Its time is
          ' then converted to the user's time zone before it is returned as recentActivity.
          Dim selectClause As String = "SELECT TOP 1 * FROM tActionLog (NOLOCK) Where Entity = 'Expense Report' AND EntityKey = " & expenseEnvelopeKey & "  AND Action in ('Approved','Rejected','Submitted','Vendor Invoice Created') Order by ActionDate DESC "

          d.RemoveParameters()
          dt = d.ExecuteDataTable(CommandType.Text, selectClause)
          If d.Populated Then
            u.TableToLocalTime(dt, "ActionDate", timeZoneIndex)
            data.Add("recentActivity", dt)
          End If
        End If

      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      dt = d.ExecuteDataTable("sptExpenseReceiptsGet")

      If d.Populated Then
        data.Add("expenseReceipts", dt)
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      dt = d.ExecuteDataTable("sptExpenseReportLoadAttachments")
      If d.Populated Then
        data.Add("attachments", dt)
      End If

      'All lookups
      data.Add("lists", New ASObject)
      ' lists is a pipe-delimited set of lookup names, and each name costs one spInitLoad call
      ' with its own CheckTime_<name> value. For example, "tCurrencyCompany|tItem" makes two
      ' calls; an empty string still splits into one empty name and makes one call. parms must
      ' carry lists, or ToString fails on Nothing.
      Dim arrLists() As String = parms("lists").ToString.Split("|")

      For index = 0 To arrLists.Length - 1
        Dim list As String = arrLists(index)

        d.RemoveParameters()
        d.AddParameter("@List", list)
        d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & arrLists(index)))))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        dt = d.ExecuteDataTable("spInitLoad")
        If d.Populated Then
          ' The currency list is reshaped into a lookup keyed by CurrencyID with Description as
          ' the label; every other list is returned as the raw table.
          If arrLists(index) = "tCurrencyCompany" Then
            CType(data("lists"), ASObject).Add(arrLists(index), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, , , , , , , "Is Blank"))
          Else
            CType(data("lists"), ASObject).Add(arrLists(index), dt)
          End If
        End If
      Next

      ' Records the visit in app history with the key and envelope number. The number is blank
      ' when the envelope row was not found.
      f.logAppHistory(companyKey, userKey, "Expenses", "user.expenses.edit", expenseEnvelopeKey, envelopeNumber, "", "i-billing")
      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns only the attachment table for an envelope. A missing key becomes 0, which skips
    ''' checkAccess, and the procedure still runs for key 0.
    ''' </summary>
    Public Function getAttachments(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("ExpenseEnvelopeKey"), 0L, "")
      If expenseEnvelopeKey > 0 And Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If
      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      dt = d.ExecuteDataTable("sptExpenseReportLoadAttachments")
      If d.Populated Then
        data.Add("attachments", dt)
      End If

      Return setResponse()
    End Function

    Public Function getConnections(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      If Not loaded("loaded") Then
        packageSetup(data, "", "", "", "connectionsExpenseReports")
      End If

      Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), userKey)
      ' The value is stored in a Short, so CountOnly must fit within the Short range.
      Dim countOnly As Short = u.OverrideBlank(parms("CountOnly"), 0L)

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", entityKey)
      d.AddParameter("@CountOnly", countOnly)
      dt = d.ExecuteDataTable("sptExpenseReportGetConnections")
      If d.Populated Then
        data.Add("expenses", dt)
      End If
      Return setResponse()


    End Function

    ''' <summary>
    ''' Returns the basic project record for ProjectKey, which defaults to 0 when blank.
    ''' </summary>
    Public Function getProject(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L)
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", projectKey)
      Dim obj As ASObject = d.ExecuteASObject("sptProjectGetBasic")
      If d.Populated Then
        data.Add("project", obj)
      End If

      Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a header object and its line changes in one request. A header key of 0 means a new
    ''' envelope and skips checkAccess. The response carries the envelope key and the line keyMap
    ''' set by updateExpenseEnvelope.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim header As ASObject = parms("header")
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(header("ExpenseEnvelopeKey"), 0L)

      If expenseEnvelopeKey > 0 And Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      updateExpenseEnvelope(header, expenseEnvelopeKey)
      Return setResponse()
    End Function

    ''' <summary>
    ''' Upserts the header when item is given, then applies inserted, updated and deleted lines from
    ''' parms("lines"). Lines are processed only when no error exists yet, so a failed header insert
    ''' leaves them untouched. Exceptions are turned into response errors rather than being raised.
    ''' </summary>
    Private Sub updateExpenseEnvelope(ByVal item As ASObject, ByVal expenseEnvelopeKey As Long)
      ' This local u shadows the inherited one within this method.
      Dim u As New Utilities

      Try
        If Not item Is Nothing Then
          ' The owner defaults to the logged user when the header has no UserKey, which is the
          ' case when getData creates a new envelope.
          Dim envelopeUserKey As Long = u.OverrideBlank(item("UserKey"), userKey)

          d.RemoveParameters()
          d.AddParameter("@UserKey", SqlDbType.Int, 16, envelopeUserKey)
          d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
          d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, expenseEnvelopeKey)
          d.AddParameter("@EnvelopeNumber", SqlDbType.VarChar, 100, u.OverrideBlank(item("EnvelopeNumber")))
          ' Both dates get the same blank-derived value, whatever the header holds.
          d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
          d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
          d.AddParameter("@Comments", u.DBValue(item("Comments")))
          d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.OverrideBlank(item("VendorKey"), 0L, ""))
          d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(item("SalesTaxKey"), 0L, ""))
          d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.OverrideBlank(item("SalesTax2Key"), 0L, ""))
          ' The three tax totals come from the top-level request parameters rather than the header
          ' object, and each is rounded to 2 decimals with a default of 0.
          d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(parms("SalesTaxAmount"), 0.0, "", 2))
          d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.OverrideBlank(parms("SalesTax1Amount"), 0.0, "", 2))
          d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.OverrideBlank(parms("salesTax2Amount"), 0.0, "", 2))
          d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("CurrencyID"), "")))
          ' A blank exchange rate defaults to 1.0, rounded to 6 decimals.
          d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item("ExchangeRate"), 1.0, "", 6), 24, 7)
          d.AddParameter("@ExchangeRateDate", SqlDbType.SmallDateTime, 16, u.DBValue(item("ExchangeRateDate")))
          d.AddParameter("@NextTranNo", SqlDbType.VarChar, ParameterDirection.Output, 100)
          d.AddIdentity("@oIdentity")
          d.ExecNonQuery("sptExpenseEnvelopeUpdate")
          ' The identity becomes response("key"), which getData and UpdateEDI read back. A value
          ' of 0 means no row was written and is reported as error -300.
          CType(response, Hashtable)("key") = addIdentity()
          If CType(response, Hashtable)("key") = CType(0, Int64) Then
            appendError("-300", "row", , "expenseReport")
          End If
        End If
        If Not errorsExist Then
          If Not IsNothing(CType(parms("lines"), ASObject)) Then
            If CType(parms("lines"), ASObject).Item("insertedItems").Length > 0 Then
              For i As Integer = 0 To CType(parms("lines"), ASObject).Item("insertedItems").Length - 1
                If Not IsNothing(CType(parms("lines"), ASObject).Item("insertedItems")(i)) Then
                  If IsNothing(CType(parms("lines"), ASObject).Item("insertedItems")(i).Item("ExpenseEnvelopeKey")) Then
                    CType(parms("lines"), ASObject).Item("insertedItems")(i).Item("ExpenseEnvelopeKey") = CType(response, Hashtable).Item("key")
                  End If
                End If
              Next
            End If
          End If
          ' updateLine is passed for both the insert and the update handlers and deleteLine for
          ' deletions, and rows are matched on ExpenseReceiptKey. The resulting map is returned as
          ' keyMap.
          Dim dm As New DataManager(CType(parms("lines"), ASObject))
          response("keyMap") = updateDM(dm, "lines", "ExpenseReceiptKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)
        End If
      Catch e As Exception
        ' Any failure in the header or line steps becomes an error message on the response, so
        ' callers see it through errorsExist.
        appendError(e.Message)
      End Try
    End Sub

    Private Function updateLine(ByVal item As ASObject) As Long
      Dim detailKey As Long = CLng(u.DBValue(u.OverrideBlank(item("ExpenseReceiptKey"), 0L)))

      d.RemoveParameters()
      d.AddParameter("@ExpenseReceiptKey", detailKey)
      d.AddParameter("@ExpenseEnvelopeKey", u.DBValue(u.OverrideBlank(item("ExpenseEnvelopeKey"), 0L)))
      ' The receipt's user is always the logged user, not the envelope owner from the line.
      d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(userKey))
      d.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, u.DBValue(u.OverrideBlank(item("ExpenseDate"))))
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0L, "")))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ProjectKey"), 0L, "")))
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0L), 0L))
      d.AddParameter("@PaperReceipt", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("PaperReceipt"), 0L, "")))
      d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable"), 0L, "")))
      d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable2"), 0L, "")))
      d.AddParameterDec("@ActualQty", u.DBValue(u.OverrideBlank(item("ActualQty"), 0.0, "", 4)))
      d.AddParameterDec("@ActualUnitCost", u.DBValue(u.OverrideBlank(item("ActualUnitCost"), 0.0, "", 4)))
      d.AddParameter("@ActualCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("ActualCost"), 0.0, "", 2)))
      d.AddParameter("@Description", u.DBValue(u.OverrideBlank(item("Description"))))
      d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(item("Comments"))))
      d.AddParameterDec("@UnitRate", u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 4)))
      d.AddParameterDec("@Markup", u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 4)))
      d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Billable"), 0L, "")))
      d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)))
      d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTaxAmount"), 0.0, "", 2)))
      d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)))
      d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)))
      d.AddParameter("@DoProjectRollup", 1)
      d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")))
      ' A blank project exchange rate defaults to 1.0, matching the header default.
      d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
      d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)))
      d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)))
      d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("OfficeKey"), 0L)))
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0L)))
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptExpenseReceiptUpdate")
      Return addIdentity()
    End Function

    ''' <summary>
    ''' Deletes an envelope together with its receipts and their attachments. The header row is read
    ''' before anything is deleted because the log text needs EnvelopeNumber afterwards. A key of 0
    ''' or less does nothing and still returns a normal response.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("ExpenseEnvelopeKey"), 0L)
      If expenseEnvelopeKey > 0 Then
        If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
          Return setResponseAccessDenied()
        End If
        Dim row As DataRow
        d.RemoveParameters()
        d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
        dt = d.ExecuteDataTable("sptExpenseReceiptsGet")
        Dim expenseEnvelopeRow As DataRow

        d.RemoveParameters()
        d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
        expenseEnvelopeRow = d.ExecuteDataRow("sptExpenseEnvelopeGet")

        ' Populated reflects the most recent query, the envelope fetch, so receipts are deleted
        ' only when the envelope row exists.
        If d.Populated Then
          For Each row In dt.Rows
            ' Each receipt goes through deleteLine, so its project rollup and attachments are
            ' handled the same way as a line deleted during a save.
            deleteLine(getASObjectFromDataRow(row, False))
          Next
        End If

        d.RemoveParameters()
        d.AddParameter("ExpenseEnvelopeKey", expenseEnvelopeKey)
        d.ExecNonQuery("sptExpenseEnvelopeDelete")
        ' A return value of -4 becomes error -404. Other negative values produce neither an error
        ' nor the log entry and notification.
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -4 Then
            appendError("-404", "row", , "expenseReport")
          End If
        Else
          'log that the expense report was deleted
          f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Expense Report Deleted", , "Expense Report " & expenseEnvelopeRow("EnvelopeNumber") & " was deleted", expenseEnvelopeRow("EnvelopeNumber"), "")
          expenseReportUpdatedRTN(expenseEnvelopeKey, True)
        End If
      End If
      Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one saved receipt with project rollup, then deletes each attachment linked to it as
    ''' an ExpenseReceipt. Keys of 0 or less belong to unsaved lines and are ignored.
    ''' </summary>
    Public Sub deleteLine(ByVal item As ASObject)
      Dim expenseReceiptKey As Long = u.OverrideBlank(item("ExpenseReceiptKey"), 0L)

      If expenseReceiptKey > 0 Then
        d.RemoveParameters()
        d.AddParameter("@ExpenseReceiptKey", expenseReceiptKey)
        d.AddParameter("@DoProjectRollup", 1)
        d.ExecNonQuery("sptExpenseReceiptDelete")

        Dim selectCMD As String = "Select AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'ExpenseReceipt' AND EntityKey = " & expenseReceiptKey
        d.RemoveParameters()
        Dim dv As DataView = d.ExecuteDataView(CommandType.Text, selectCMD)
        If d.Populated Then
          Dim attKey As Long
          For Each Row In dv
            attKey = u.OverrideNull(Row("AttachmentKey"), 0L)
            f.DeleteAttachment(attKey, companyKey, userKey)
          Next
        End If

      End If
    End Sub

    ''' <summary>
    ''' Submits an envelope for approval. Only the owner, or a caller holding billingeditanyone, may
    ''' submit. A return value of 4 means the procedure approved the envelope directly, so it is
    ''' logged as Approved and no email goes out. Otherwise the envelope is logged as Submitted and
    ''' the owner's approver is notified and emailed from the submitter's address.
    ''' </summary>
    Public Function submitForApproval(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)
      Dim expenseUserKey As Long = u.OverrideBlank(parms("data")("UserKey"), 0L)
      Dim envelopeNumber As String = u.OverrideBlank(parms("data")("EnvelopeNumber"))
      Dim approvalComments As String = u.OverrideBlank(parms("data")("ApprovalComments"), "")
      Dim logText As String = ""

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      ' For example, logged user 10 submitting an envelope owned by user 12 is refused unless user
      ' 10 holds billingeditanyone.
      If Not (userKey = expenseUserKey) And Not hasRight("billingeditanyone") Then
        Return setResponseAccessDenied()
      End If

      Dim expenseApproverEmail As String = ""
      Dim submitterEmail As String = ""
      Dim expenseApprover As Long = 0

      ' The approver and both email addresses are resolved from the owner's user record before the
      ' submit call. A blank approver email skips the notification, the email and the
      ' self-approval branch below.
      Dim usr As DataRow = f.GetUserRow(expenseUserKey)
      If Not IsNothing(usr) Then
        expenseApprover = u.OverrideNull(usr("ExpenseApprover"), CType(0, Int64))
        submitterEmail = u.OverrideNull(usr("Email"))
        If expenseApprover > 0 Then
          usr = f.GetUserRow(expenseApprover)
          If Not IsNothing(usr) Then expenseApproverEmail = u.OverrideNull(usr("Email"))
        End If
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.AddParameter("@SubmittedByKey", userKey)
      d.ExecNonQuery("sptExpenseEnvelopeSubmit")

      ' -1 and -2 map to errors of the same codes, and any other negative value maps to -3; the
      ' method returns without logging or notifying.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          appendError("-1", "row", , "expenseReport")
        ElseIf d.ReturnValue = -2 Then
          appendError("-2", "row", , "expenseReport")
        Else
          appendError("-3", "row", , "expenseReport")
        End If
        Return setResponse()
      Else
        If d.ReturnValue = 4 Then
          logText = envelopeNumber & " was approved."
          f.LogEvent(expenseUserKey, "Expense Report", expenseEnvelopeKey, "Approved", , logText, envelopeNumber)
          expenseReportUpdatedRTN(expenseEnvelopeKey)

          Return setResponse()
        End If

        logText = envelopeNumber & " was submitted."
        f.LogEvent(expenseUserKey, "Expense Report", expenseEnvelopeKey, "Submitted", , logText, envelopeNumber)
        expenseReportUpdatedRTN(expenseEnvelopeKey)

        Dim email As New EmailV2(companyKey, userKey)
        Try

          If expenseApproverEmail.Length > 0 Then
            ' When the owner is their own approver, no email is sent and the envelope is approved
            ' at once instead.
            If Not (expenseApprover = expenseUserKey) Then
              'update the notification
              u.notificationCountUpdate(companyKey, userKey, NotificationType.Expense, expenseEnvelopeKey, expenseApprover, True)
              u.publishAPINotification(companyKey, userKey, NotificationType.Expense, expenseEnvelopeKey, expenseApprover)

              Dim emailContent As New ASObject
              With email
                emailContent("ExpenseApprover") = expenseApprover
                emailContent("Action") = 1
                If .processEmailPage(EmailV2.EmailType.Expense, expenseEnvelopeKey, emailContent) > 0 Then
                  .subject = envelopeNumber & " - " & .localizeSubject("|36452|An expense report has been sent To you For your approval|", EmailV2.EmailType.Expense)
                  .addTo(u.OverrideNull(expenseApproverEmail), "")
                  .from = submitterEmail
                  .sendMail("approvals")
                End If
              End With
            Else
              ' approve runs its own initRequest on the same request, so parms("data") still
              ' carries the key, number, comments and UserKey. The owner passes
              ' checkExpenseApprover because they are their own approver. For example, user 12
              ' with ExpenseApprover 12 submits and the envelope goes straight to approved.
              approve(request)
            End If
          End If
        Catch e As System.Exception
          ' Failures while notifying or emailing are written to the event log only; the submission
          ' itself stands and the response reports no error.
          f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "errorMessage: " & e.Message & " stack trace: " & e.StackTrace, , "There was an error sending email", envelopeNumber)
        End Try

        Return setResponse()
      End If

    End Function

    ''' <summary>
    ''' Approves a submitted envelope. The caller must be the owner's approver or that approver's
    ''' backup; any other caller needs both billing_expenserptapproveimported and an instance built
    ''' for API use. After success it emails the owner and a different submitter, may create a
    ''' voucher, and emails NotifyEmail.
    ''' </summary>
    Public Function approve(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)
      Dim envelopeNumber As String = u.OverrideBlank(parms("data")("EnvelopeNumber"))
      Dim approvalComments As String = u.OverrideBlank(parms("data")("ApprovalComments"))
      Dim expenseUserKey As Long = u.OverrideBlank(parms("data")("UserKey"), 0L)
      Dim logText As String = ""
      Dim EnvelopeRow As DataRow
      Dim userRow As DataRow

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      If Not checkExpenseApprover(expenseUserKey) Then
        ' Denial is taken unless both conditions hold: a caller who has the right on an instance
        ' built without forAPI is still refused.
        If Not hasRight("billing_expenserptapproveimported") Or Not _forAPI Then
          Return setResponseAccessDenied()
        End If
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.ExecNonQuery("sptExpenseEnvelopeApprove")

      ' -1 maps to -4 and any other negative value to -5, and the response is returned without
      ' setResponse.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          appendError("-4", "row", , "expenseReport")
        Else
          appendError("-5", "row", , "expenseReport")
        End If
        Return response
      Else
        If approvalComments.Length > 0 Then
          logText = envelopeNumber & " was approved with comment: " & approvalComments
        Else
          logText = envelopeNumber & " was approved."
        End If

        f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Approved", , logText, envelopeNumber)
        expenseReportUpdatedRTN(expenseEnvelopeKey)

        d.RemoveParameters()
        d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
        ' The envelope is re-read after approval to obtain the owner, submitter and notify
        ' addresses for the emails below.
        EnvelopeRow = d.ExecuteDataRow("sptExpenseEnvelopeGet")

        userRow = f.GetUserRow(expenseUserKey)

        Try
          Dim email As New EmailV2(companyKey, userKey)
          'send email to submitter
          If u.OverrideNull(EnvelopeRow("Email")).Length > 0 Then
            Dim emailContent As New ASObject
            With email
              emailContent("Action") = 2
              If .processEmailPage(EmailV2.EmailType.Expense, expenseEnvelopeKey, emailContent) > 0 Then
                .subject = envelopeNumber & " - " & .localizeSubject("|36453|Your expense report has been approved|", EmailV2.EmailType.Expense)
                .addTo(u.OverrideNull(EnvelopeRow("Email")), "")
                .from = userEmail
                .sendMail("approvals")

                ' When someone other than the owner submitted, the same approval email is sent a
                ' second time to the submitter alone.
                If Not u.OverrideNull(EnvelopeRow("UserKey"), 0L) = u.OverrideBlank(EnvelopeRow("SubmittedByKey"), 0L) Then
                  .clearRecipients()
                  .addTo(u.OverrideNull(EnvelopeRow("SubmittedByEmail")), "")
                  .sendMail("approvals")
                End If
              End If
            End With
          End If

          ' With AutoGenVoucherFromER set to 1, a voucher is created right after approval. Because
          ' this sits inside the same Try after the submitter email, an exception while sending
          ' that email skips voucher creation.
          Dim HeaderAutoGenPref As Long = u.OverrideBlank(f.GetPreference(companyKey, "AutoGenVoucherFromER"), 0L, "")
          If HeaderAutoGenPref = 1 Then
            Dim invoiceKey As Integer = createInvoice(expenseEnvelopeKey)
            If invoiceKey < 0 Then
              ' Negative procedure results are shifted by 500 into an error code; for example, -2
              ' becomes -502. A result of 0 is added to data as voucherKey 0.
              appendError(invoiceKey - 500, "row")
            Else
              data.Add("voucherKey", invoiceKey)
            End If
          End If

          If u.OverrideNull(EnvelopeRow("NotifyEmail")).Length > 0 Then
            Dim emailContent As New ASObject
            With email
              .clearRecipients()
              emailContent("Action") = 2
              If .processEmailPage(EmailV2.EmailType.Expense, expenseEnvelopeKey, emailContent) > 0 Then
                ' This subject is not localized, unlike the owner's approval subject.
                .subject = envelopeNumber & " - An expense report has been approved"
                .addTo(u.OverrideNull(EnvelopeRow("NotifyEmail")), "")
                .from = userEmail
                .sendMail("approvals")
              End If
            End With
          End If
        Catch ex As System.Exception
          f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "errorMessage: " & ex.Message & " stack trace: " & ex.StackTrace, , "There was an error sending approval email", envelopeNumber)
        End Try

        ' This row was read before any voucher was created, so it shows the envelope as it stood
        ' just after approval.
        data.Add("updatedRow", getASObjectFromDataRow(EnvelopeRow, False))
        If Not errorsExist Then
          ' The approval notification moves to "approved" only when no error was added, so a
          ' failed voucher leaves it unchanged.
          u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Expense, expenseEnvelopeKey, "approved", False)
        End If
        Return setResponse()
      End If
    End Function

    ''' <summary>
    ''' Returns an approved envelope to an earlier state. Only the owner's approver or that
    ''' approver's backup may do so. expenseApproverEmail holds the owner's address, read from
    ''' expenseUserKey's row, and the owner is emailed unless that address is the caller's own.
    ''' </summary>
    Public Function unapprove(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)
      Dim envelopeNumber As String = u.OverrideBlank(parms("data")("EnvelopeNumber"))
      Dim approvalComments As String = u.OverrideBlank(parms("data")("ApprovalComments"))
      Dim expenseUserKey As Long = u.OverrideBlank(parms("data")("UserKey"), 0L)
      Dim logText As String = ""

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      If Not checkExpenseApprover(expenseUserKey) Then
        Return setResponseAccessDenied()
      End If

      Dim expenseApproverEmail As String = ""
      Dim userRow As DataRow = f.GetUserRow(expenseUserKey)

      If Not IsNothing(userRow) Then
        expenseApproverEmail = u.OverrideNull(userRow("Email"))
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.ExecNonQuery("sptExpenseEnvelopeUnapprove")

      ' -1 maps to error -6 and returns at once. Other negative values fall through to the email
      ' step without an error, log entry or notification.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          appendError("-6", "row", , "expenseReport")
          Return response
        End If
      Else
        If approvalComments.Length > 0 Then
          logText = envelopeNumber & " was unapproved with comment: " & approvalComments
        Else
          logText = envelopeNumber & " was unapproved."
        End If

        f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Unapproved", , logText, envelopeNumber)
        expenseReportUpdatedRTN(expenseEnvelopeKey)
      End If

      Dim email As New EmailV2(companyKey, userKey)
      Dim emailContent As New ASObject
      If expenseApproverEmail.Length > 0 Then
        If Not expenseApproverEmail = userEmail Then
          With email
            emailContent("Action") = 4
            If .processEmailPage(EmailV2.EmailType.Expense, expenseEnvelopeKey, emailContent) > 0 Then
              .subject = .localizeSubject("|36454|Your expense report has been unapproved|", EmailV2.EmailType.Expense)
              .addTo(u.OverrideNull(expenseApproverEmail), "")
              .from = userEmail
              .sendMail("approvals")
            End If
          End With
        End If
      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Rejects an envelope. Only checkAccess guards it, and it does not test approver standing. The
    ''' owner and the submitter come from the request or, when UserKey is missing, from the envelope
    ''' row. The owner is emailed from the caller's address, and so is the submitter when that is a
    ''' different user.
    ''' </summary>
    Public Function reject(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)
      Dim envelopeNumber As String = u.OverrideBlank(parms("data")("EnvelopeNumber"))
      Dim approvalComments As String = u.OverrideBlank(parms("data")("ApprovalComments"))

      Dim expenseUserKey As Long = u.OverrideBlank(parms("data")("UserKey"), 0L)
      Dim submittedByKey As Long = u.OverrideBlank(parms("data")("SubmittedByKey"), 0L)
      Dim logText As String = ""

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      ' Reading the envelope only when UserKey is 0 means a request that carries UserKey but no
      ' SubmittedByKey keeps submittedByKey at 0.
      If expenseUserKey = 0 Then
        d.RemoveParameters()
        d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
        Dim expenseEnvelopeRow As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptExpenseEnvelopeGet")
        If Not IsNothing(expenseEnvelopeRow) Then
          expenseUserKey = u.OverrideNull(expenseEnvelopeRow("UserKey"), 0L)
          submittedByKey = u.OverrideNull(expenseEnvelopeRow("SubmittedByKey"), 0L)
        End If
      End If

      Dim expenseUserEmail As String = ""
      Dim userRow As DataRow = f.GetUserRow(expenseUserKey)
      If Not IsNothing(userRow) Then
        expenseUserEmail = u.OverrideNull(userRow("Email"))
      End If

      Dim LoggedUserEmail As String = ""
      userRow = f.GetUserRow(userKey)
      If Not IsNothing(userRow) Then
        LoggedUserEmail = u.OverrideNull(userRow("Email"))
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@ApprovalComments", approvalComments)
      d.ExecNonQuery("sptExpenseEnvelopeReject")

      ' -1 means an item was already billed or posted to WIP. Other negative values still go on to
      ' the emails.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          appendError("An item on the report has either been billed or posted to WIP and can not be rejected", "row")
          Return response
        End If
      Else
        If approvalComments.Length > 0 Then
          logText = envelopeNumber & " was rejected with comment: " & approvalComments
        Else
          logText = envelopeNumber & " was rejected."
        End If

        f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Rejected", , logText, envelopeNumber)
        expenseReportUpdatedRTN(expenseEnvelopeKey)
      End If

      Dim email As New EmailV2(companyKey, userKey)
      If expenseUserEmail.Length > 0 Then
        ' Addresses are compared so that a caller rejecting their own report gets no email.
        If Not expenseUserEmail = LoggedUserEmail Then
          Dim emailContent As New ASObject
          With email
            emailContent("Action") = 3
            If .processEmailPage(EmailV2.EmailType.Expense, expenseEnvelopeKey, emailContent) > 0 Then
              .subject = envelopeNumber & " - " & .localizeSubject("|36455|Your expense report has been rejected|", EmailV2.EmailType.Expense)
              .addTo(u.OverrideNull(expenseUserEmail), "")
              .from = LoggedUserEmail
              .sendMail("approvals")

              ' The submitter receives the same rejection email only when their key differs from
              ' the owner's; a 0 submitter key also differs from any owner key.
              If Not u.OverrideNull(expenseUserKey, CType(0, Int64)) = u.OverrideBlank(submittedByKey, CType(0, Int64), "") Then
                Dim submittedByEmail As String = ""
                Dim submittedByUser As DataRow = f.GetUserRow(submittedByKey)
                If Not IsNothing(submittedByUser) Then
                  submittedByEmail = u.OverrideNull(submittedByUser("Email"))
                End If
                .clearRecipients()
                .addTo(u.OverrideNull(submittedByEmail), "")
                .sendMail("approvals")
              End If

            End If
          End With
        End If
      End If

      ' The response is returned directly after setEndTime rather than through setResponse.
      If Not errorsExist Then u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Expense, expenseEnvelopeKey, "rejected", False)
      setEndTime()
      Return response
    End Function

    ''' <summary>
    ''' Creates vendor vouchers from an approved envelope. A negative result becomes an error code
    ''' 100 lower; for example, -3 becomes "-103". On success it returns voucherKeyList, copies
    ''' receipt attachments onto voucher lines, logs the event and emails the voucher's approver.
    ''' </summary>
    Public Function createInvoice(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)
      Dim envelopeNumber As String = u.OverrideBlank(parms("data")("EnvelopeNumber"))
      Dim selectCmd As String = ""
      Dim voucherKey As Long
      Dim approverEmail As String = ""
      Dim approvedBy As Long
      Dim userRow As DataRow
      Dim loggedUserEmail As String = ""
      Dim invoiceNumber As String = ""

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@LoggedUserKey", userKey)
      d.AddParameter("@VoucherKeyList", SqlDbType.VarChar, ParameterDirection.Output, 1000)
      d.ExecNonQuery("sptExpenseEnvelopeCreateVoucher")

      If d.ReturnValue < 0 Then
        appendError((d.ReturnValue - 100).ToString, "row")
      Else
        ' The output list comes back as text sized up to 1000 characters; its contents are
        ' returned to the caller unparsed.
        CType(response, Hashtable)("voucherKeyList") = u.OverrideNull(d.GetParameterValue("@VoucherKeyList"))
        copyAttachmentsToInvoice(expenseEnvelopeKey, companyKey, userKey)

        d.RemoveParameters()
        ' The envelope row is read again afterwards to obtain VoucherKey and the stored
        ' EnvelopeNumber, which replaces the number sent in the request.
        selectCmd = "SELECT * FROM tExpenseEnvelope (NOLOCK) where ExpenseEnvelopeKey = " & expenseEnvelopeKey
        Dim expenseEnvelopeRow As DataRow = d.ExecuteDataRow(CommandType.Text, selectCmd)
        If d.Populated Then
          voucherKey = u.OverrideNull(expenseEnvelopeRow("VoucherKey"), 0L)
          envelopeNumber = u.OverrideBlank(expenseEnvelopeRow("EnvelopeNumber"))
        End If
        ' The event is logged only when a number is known; a blank number skips it.
        If envelopeNumber.Length > 0 Then f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Vendor Invoice Created", , "Expense Report " & envelopeNumber & " had a voucher created", envelopeNumber)

        If voucherKey > 0 Then
          d.RemoveParameters()
          selectCmd = "SELECT * FROM tVoucher (NOLOCK) where VoucherKey = " & voucherKey
          Dim voucherRow As DataRow = d.ExecuteDataRow(CommandType.Text, selectCmd)
          If d.Populated Then
            approvedBy = u.OverrideNull(voucherRow("ApprovedByKey"), 0L)
            invoiceNumber = u.OverrideNull(voucherRow("InvoiceNumber"), "")
          End If

          If approvedBy > 0 Then
            userRow = f.GetUserRow(approvedBy)
            approverEmail = u.OverrideNull(userRow("Email"), "")
          End If

          userRow = f.GetUserRow(userKey)
          loggedUserEmail = u.OverrideNull(userRow("Email"), "")

          ' The approver is emailed only when set, when they have an address and when that address
          ' is not the caller's. For example, an approver 20 whose address matches the caller's
          ' gets no email.
          If approvedBy > 0 And approverEmail.Length > 0 And Not approverEmail = loggedUserEmail Then
            Dim email As New EmailV2(companyKey, userKey)
            Try
              Dim emailContent As New ASObject
              With email
                emailContent("ExpenseApprover") = approvedBy
                emailContent("action") = 1
                If .processEmailPage(EmailV2.EmailType.VendorInvoice, voucherKey, emailContent) > 0 Then
                  .subject = .localizeSubject("|36875|A vendor invoice has been sent to you for your approval (|", EmailV2.EmailType.VendorInvoice) & invoiceNumber & ")"
                  .addTo(u.OverrideNull(approverEmail), "")
                  .from = loggedUserEmail
                  .sendMail("approvals")
                End If
              End With
            Catch e As System.Exception
              f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "errorMessage: " & e.Message & " stack trace: " & e.StackTrace, , "There was an error sending email", envelopeNumber)
            End Try

          End If
        End If
      End If
      Return setResponse()
    End Function

    ''' <summary>
    ''' Overload used by approve for automatic voucher creation; it returns the procedure's return
    ''' value. A positive value counts as success and is logged as the voucher's key under both the
    ''' Expense Report and the Vendor Invoice entities, 0 logs nothing, and negative values are
    ''' handled by the caller.
    ''' </summary>
    Private Function createInvoice(ByVal expenseEnvelopeKey As Long) As Integer
      Dim envelopeNumber As String = ""
      Dim selectCmd As String = ""
      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      d.AddParameter("@LoggedUserKey", userKey)
      d.AddParameter("@VoucherKeyList", SqlDbType.VarChar, ParameterDirection.Output, 1000)
      d.ExecNonQuery("sptExpenseEnvelopeCreateVoucher")

      createInvoice = d.ReturnValue
      If createInvoice > 0 Then
        response("voucherKeyList") = u.OverrideNull(d.GetParameterValue("@VoucherKeyList"))
        copyAttachmentsToInvoice(expenseEnvelopeKey, companyKey, userKey)
        d.RemoveParameters()
        dt = d.ExecuteDataTable(CommandType.Text, "Select EnvelopeNumber from tExpenseEnvelope (NOLOCK) Where ExpenseEnvelopeKey = " & expenseEnvelopeKey.ToString)
        ' Only the first row's EnvelopeNumber is used, for the log text.
        envelopeNumber = u.OverrideBlank(dt.Rows(0)("EnvelopeNumber"), "")

        f.LogEvent(userKey, "Expense Report", expenseEnvelopeKey, "Vendor Invoice Created", , "Expense Report " & envelopeNumber & " had a voucher created", envelopeNumber)
        f.LogEvent(userKey, "Vendor Invoice", createInvoice, "Vendor Invoice Created", , "Vendor Invoice " & envelopeNumber & " had a voucher created", envelopeNumber)
      End If

    End Function

    ''' <summary>
    ''' Copies each attachment of the envelope whose row has VoucherDetailKey above 0 onto that
    ''' tVoucherDetail row; attachments without a voucher line are skipped. The companyKey and
    ''' userKey parameters shadow the inherited fields, and both callers pass those same values.
    ''' </summary>
    Private Sub copyAttachmentsToInvoice(ByVal expenseEnvelopeKey As Long, companyKey As Long, userKey As Long)
      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
      Dim dv As DataView = d.ExecuteDataView("sptExpenseReportLoadAttachments")
      For Each View As DataRowView In dv
        Dim attKey As Long = u.OverrideNull(View("AttachmentKey"), 0L)
        Dim voucherDetailKey As Long = u.OverrideNull(View("VoucherDetailKey"), 0L)

        If voucherDetailKey > 0 Then
          f.CopyAttachment(attKey, "tVoucherDetail", voucherDetailKey, companyKey, userKey)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Marks the envelope paid through sptExpenseEnvelopeSetPaid with the request's envelope number
    ''' and the caller's company and user. The resulting table is kept in dt and not added to data.
    ''' </summary>
    Public Function setPaid(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, expenseEnvelopeKey)
      d.AddParameter("@EnvelopeNumber", SqlDbType.VarChar, 100, u.OverrideBlank(parms("data")("EnvelopeNumber")))
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)
      dt = d.ExecuteDataTable("sptExpenseEnvelopeSetPaid")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reverses setPaid through sptExpenseEnvelopeSetUnpaid with the same inputs; its result table
    ''' is likewise kept only in dt.
    ''' </summary>
    Public Function setUnpaid(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim expenseEnvelopeKey As Long = u.OverrideBlank(parms("data")("ExpenseEnvelopeKey"), 0L)

      If Not checkAccess("tExpenseEnvelope", expenseEnvelopeKey) Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters()
      d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, expenseEnvelopeKey)
      d.AddParameter("@EnvelopeNumber", SqlDbType.VarChar, 100, u.OverrideBlank(parms("data")("EnvelopeNumber")))
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)
      dt = d.ExecuteDataTable("sptExpenseEnvelopeSetUnpaid")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Copies an envelope for the caller. The source key is read from lower-case
    ''' expenseEnvelopeKey, and a key of 0 does nothing. The new key is returned in
    ''' data("ExpenseEnvelopeKey").
    ''' </summary>
    Public Function copyExpenseEnvelope(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim copyExpenseEnvelopeKey As Long = u.OverrideBlank(parms("expenseEnvelopeKey"), 0L)

      If copyExpenseEnvelopeKey > 0 Then
        d.RemoveParameters()
        d.AddParameter("@CopyExpenseEnvelopeKey", SqlDbType.Int, 16, copyExpenseEnvelopeKey)
        d.AddParameter("@CreatedByKey", userKey)
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptExpenseEnvelopeCopy")

        ' Return codes are inspected only when the data layer recorded no errors. -36, -33, -31
        ' and -21 pass through unchanged and any other negative value becomes -1.
        If d.ErrorCount = 0 Then
          If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
              Case -36
                appendError("-36", "row")
              Case -33
                appendError("-33", "row")
              Case -31
                appendError("-31", "row")
              Case -21
                appendError("-21", "row")
              Case Else
                appendError("-1", "row")
            End Select
          Else
            CType(data, Hashtable)("ExpenseEnvelopeKey") = d.GetIdentity("@oIdentity")
          End If
        End If
      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the vendor record for defaults; a blank VendorKey becomes 0.
    ''' </summary>
    Public Function getVendorDefaults(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      d.RemoveParameters()
      d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.OverrideBlank(parms("data")("VendorKey"), 0L))
      CType(data, Hashtable)("vendor") = d.ExecuteASObject("sptVendorGet")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns a user's record for defaults; a blank UserKey becomes 0.
    ''' </summary>
    Public Function getUserDefaults(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      d.RemoveParameters()
      d.AddParameter("@UserKey", SqlDbType.Int, 16, u.OverrideBlank(parms("data")("UserKey"), 0L))
      CType(data, Hashtable)("user") = d.ExecuteASObject("sptUserGet")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns one sales tax record; a blank SalesTaxKey becomes 0.
    ''' </summary>
    Public Function getSalesTax(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      d.RemoveParameters()
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(parms("data")("SalesTaxKey"), 0L))
      CType(data, Hashtable)("salesTax") = d.ExecuteASObject("sptSalesTaxGet")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns True when the logged user is the owner's ExpenseApprover or that approver's
    ''' BackupApprover. For example, owner 12 has approver 20, whose backup is 31: users 20 and 31
    ''' pass, and owner 12 fails unless 12 is their own approver. A missing owner row leaves both
    ''' keys 0.
    ''' </summary>
    Private Function checkExpenseApprover(ByVal expenseUserKey As Long) As Boolean
      Dim expenseApproverKey As Long = 0
      Dim backupApproverKey As Long = 0
      Dim rowData As DataRow = f.GetUserRow(expenseUserKey)

      If Not IsNothing(rowData) Then
        expenseApproverKey = u.OverrideBlank(rowData("ExpenseApprover"), 0L, "")
        'get the backup approver
        Dim appRowData As DataRow = f.GetUserRow(expenseApproverKey)
        If Not IsNothing(appRowData) Then
          backupApproverKey = u.OverrideBlank(appRowData("BackupApprover"), 0L, "")
        End If
      End If

      If expenseApproverKey = userKey Or backupApproverKey = userKey Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Returns True when the logged user is the owner, the approver or the backup approver, or
    ''' holds billingeditanyone or billingviewallexpense. A 0 passed for an approver key matches
    ''' only a logged user of 0.
    ''' </summary>
    Private Function userCanAccessExpenseReport(ByVal expenseUserKey As Long, ByVal expenseApproverKey As Long, ByVal expenseBackupApproverKey As Long) As Boolean
      If Not (expenseUserKey = userKey) And Not (expenseApproverKey = userKey) And Not (expenseBackupApproverKey = userKey) Then
        If Not hasRight("billingeditanyone") Then
          If Not hasRight("billingviewallexpense") Then
            Return False
          End If
        End If
      End If
      Return True
    End Function

    ''' <summary>
    ''' Imports one expense report. It saves header and lines through updateData, reads back the
    ''' stored number and owner through getData, logs the import and then applies the imported
    ''' status. Status 2 submits, 4 approves and any other value leaves the report saved only. The
    ''' response returned is updateData's, so errors from the later steps do not reach the caller.
    ''' </summary>
    Public Function UpdateEDI(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      ' 2 is submitted, 4 is approved
      Dim Status As Long = u.OverrideBlank(parms("header")("Status"), 2L)

      ' One request object is reused: first for getData, then, after clearParams, for the status
      ' step.
      Dim apiRequest As New RemoteObjectRequest(companyKey, userKey)
      Dim ExpenseEnvelopeKey As Integer
      Dim EnvelopeNumber As String = String.Empty
      Dim envelopeUserKey As Integer

      'Insert Header and Lines into Expense Report
      Dim vresponse As New ASObject
      ' The original request is saved as is, so its header and lines parameters are the ones
      ' updateData reads.
      vresponse = updateData(request)

      If Not responseErrorsExist(vresponse) Then
        EnvelopeNumber = u.OverrideBlank(parms("header")("EnvelopeNumber"), String.Empty)

        ' A key of 0 converts to False and skips the read-back; ExpenseEnvelopeKey and
        ' envelopeUserKey then stay 0, yet logging and the status step still run.
        If CBool(vresponse("key")) Then
          ExpenseEnvelopeKey = CInt(vresponse("key"))

          'Get data using ExpenseEnvelopeKey to find the EnvelopeNumber
          apiRequest.addParam("ExpenseEnvelopeKey", ExpenseEnvelopeKey)
          apiRequest.addParam("lists", String.Empty)

          ' getData runs its own access check and app-history entry. Because lists is empty, it
          ' makes one spInitLoad call with an empty list name.
          Dim vresponse2 As ASObject = getData(apiRequest)

          If Not IsNothing(vresponse2("data")("expenseEnvelope")) Then
            EnvelopeNumber = vresponse2("data")("expenseEnvelope")("EnvelopeNumber")

            envelopeUserKey = CInt(vresponse2("data")("expenseEnvelope")("UserKey"))
          End If
        End If

        Dim logText As String = EnvelopeNumber & " was imported."
        f.LogEvent(userKey, "Expense Report", ExpenseEnvelopeKey, "Inserted", , logText, EnvelopeNumber)
        expenseReportUpdatedRTN(ExpenseEnvelopeKey)

        Dim subRequest As New ASObject
        subRequest.Add("UserKey", envelopeUserKey)
        subRequest.Add("ExpenseEnvelopeKey", ExpenseEnvelopeKey)
        subRequest.Add("EnvelopeNumber", EnvelopeNumber)

        ' Status was read from the header before any of these calls, and a blank value defaults to
        ' 2.
        Select Case Status
          Case 2
            'Submits Expense Report for approval
            subRequest.Add("ApprovalComments", "Imported as Submitted")
            apiRequest.clearParams()
            apiRequest.addParam("data", subRequest)
            submitForApproval(apiRequest)
          Case 4
            'Approves Expense Report
            subRequest.Add("ApprovalComments", "Imported as Approved")
            apiRequest.clearParams()
            apiRequest.addParam("data", subRequest)
            ' approve applies its normal checks, so an importer who is not the owner's approver
            ' needs billing_expenserptapproveimported on an instance built for API use.
            approve(apiRequest)
          Case Else
        End Select

      End If

      Return vresponse
    End Function

    ''' <summary>
    ''' Normalises one import row before validateData runs. A header row validates keys and currency
    ''' and pushes the envelope-level values onto every detail row, and detail rows read those
    ''' values back. A detail row therefore sees DefaultGLCompanyKey, tax keys and rates only after
    ''' its header has been prepared. Returns True when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
      ' This local f shadows the inherited one for the rest of the method.
      Dim f As New GALTEVIO.Framework.Functions()
      With validation
        Dim projectKey As Long
        Dim currencyID As String = ""
        Dim exRate As Double = 0
        Dim glCompanyKey As Long = 0
        Dim useGLCompany As Boolean = False
        useGLCompany = u.convertBoolean(.rights.Pref("RestrictToGLCompany"))

        If .fieldScope = Validation.ValidationFieldScope.Header Then
          .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey")))
          .validLength("EnvelopeNumber", 100)
          ' The user must resolve to an employee. The key found here sets the header UserKey,
          ' which is also copied to each detail row.
          Dim userKey As Long = f.validUser(.companyKey, .getFieldValue("UserKey"), UserType.Employee, -1, False)
          .setEntityKey("UserKey", userKey)
          .setEntityKey("Status", f.validExpenseReportApprovalStatus(.getFieldValue("ApprovalStatus")))

          Dim rowData As DataRow
          ' The owner's GL company is read only for a positive user key and is later passed down
          ' as each line's default.
          If userKey > 0 Then
            rowData = f.GetUserRow(userKey)
            glCompanyKey = u.OverrideBlank(rowData("GLCompanyKey"), CType(0, Int64), "")
          End If

          'Multicurrency Validation
          If u.convertBoolean(.rights.Pref("MultiCurrency")) Then
            currencyID = UCase(.getFieldValue("CurrencyID"))
            If currencyID.Length > 0 Then
              ' -1 rejects the currency, -2 clears it and sets the rate to 1, and -3 demands a
              ' bank account in that currency; any other result accepts it.
              Select Case f.validCurrency(.companyKey, currencyID)
                Case -1 : .addRowError("Invalid currency")
                Case -2 : .setFieldValue("CurrencyID", "") : .setFieldValue("ExchangeRate", 1)
                Case -3 : .addRowError("You must have a bank account for this currency")
              End Select

            Else
              'If currency id is blank, set exchange rate to 1
              .setFieldValue("ExchangeRate", 1)
            End If
          End If

          ' The header rate defaults to 1.0 when blank and is copied to every line for amount
          ' conversion. For example, a header rate of 1.25 becomes each line's ExchangeRate 1.25.
          exRate = .getFieldValue("ExchangeRate", 1.0, 6)
          .setValueOnEveryDetailRow("ExchangeRate", exRate)


          .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
          .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))

          ' The same positive key used for both taxes is refused; two blank or 0 keys are allowed.
          If .getFieldValue("SalesTaxKey", 0L) > 0 And .getFieldValue("SalesTaxKey", 0L) = .getFieldValue("SalesTax2Key", 0L) Then
            .addRowError("You may not use the same value for Sales Tax 1 and 2")
          End If

          .validLength("Comments", 4000)

          ' -1 marks every line as new and lineDirty flags it as changed, so each imported line is
          ' saved as an insert.
          .setValueOnEveryDetailRow("ExpenseReceiptKey", -1)
          .setValueOnEveryDetailRow("lineDirty", True)
          .setValueOnEveryDetailRow("UserKey", .getFieldValue("UserKey", CType(0, Int64)))
          .setValueOnEveryDetailRow("SalesTaxKey", .getFieldValue("SalesTaxKey", CType(0, Int64)))
          .setValueOnEveryDetailRow("SalesTax2Key", .getFieldValue("SalesTax2Key", CType(0, Int64)))
          .setFieldValue("calculateSalesTaxHeader", True)
          .setValueOnEveryDetailRow("DefaultGLCompanyKey", glCompanyKey)
        Else
          .validDate("ExpenseDate")
          ' Only active or pending projects the line's user can charge are accepted; a result of 0
          ' makes the row fail.
          projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .getFieldValue("UserKey"), ProjectActiveStatus.Active_OR_Pending, -1, 1, 0)

          If projectKey = 0 Then
            .addRowError("The user does not have access to add expenses to this project.")
          End If

          Dim rowData As DataRow
          .setEntityKey("ProjectKey", projectKey)
          Dim intTaskKey As Long = f.ValidTask(projectKey, .getFieldValue("TaskKey"), TaskRestriction.WBS_And_LastLevelTasks)
          .setEntityKey("TaskKey", intTaskKey)
          Dim projectGLCompanyKey As Long = 0
          If projectKey > 0 Then
            rowData = f.GetProjectRow(projectKey)
            projectGLCompanyKey = u.OverrideBlank(rowData("GLCompanyKey"), CType(0, Int64), "")
            currencyID = u.OverrideBlank(rowData("CurrencyID"), "")
            .setFieldValue("PCurrencyID", currencyID)
          End If

          'If PExchangeRate = 0 AND currencyID = 0's
          If .getFieldValue("PExchangeRate", CType(0, Int64)) = 0 Or .getFieldValue("PCurrencyID").Length = 0 Then
            .setFieldValue("PExchangeRate", 1)
          End If

          glCompanyKey = .getFieldValue("DefaultGLCompanyKey", CType(0, Int64))

          ' With RestrictToGLCompany set, the expense type must belong to the project's GL company
          ' or, when the project has none, to the owner's default GL company. Without it, any
          ' expense type item passes.
          If useGLCompany Then
            If projectGLCompanyKey > 0 Then
              .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.ExpenseType, , projectGLCompanyKey, , "transactions"))
            Else
              .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.ExpenseType, , glCompanyKey, , "transactions"))
            End If
          Else
            .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.ExpenseType, -1))
          End If

          .validLength("Description", 100)

          ' A positive tax amount needs the matching tax key, which the header step copied onto
          ' the line.
          If .validNumber("SalesTax1Amount", 0.0) Then
            If .getFieldValue("SalesTax1Amount", CType(0, Double)) > 0.0 And .getFieldValue("SalesTaxKey", CType(0, Int64)) = 0 Then
              .addRowError("There is no Sales Tax 1 ID on this Expense Report to apply to the tax amount on this line")
            End If
          End If

          If .validNumber("SalesTax2Amount", 0.0) Then
            If .getFieldValue("SalesTax2Amount", CType(0, Double)) > 0.0 And .getFieldValue("SalesTax2Key", CType(0, Int64)) = 0 Then
              .addRowError("There is no Sales Tax 2 ID on this Expense Report to apply to the tax amount on this line")
            End If
          End If

          ' Blank tax amounts become 0 so that the sum and the Taxable flags below work on
          ' numbers.
          If .getFieldValue("SalesTax1Amount").Length = 0 Then
            .setFieldValue("SalesTax1Amount", 0.0)
          End If

          If .getFieldValue("SalesTax2Amount").Length = 0 Then
            .setFieldValue("SalesTax2Amount", 0.0)
          End If

          ' The total tax is the sum of both parts; for example, 1.50 and 0.25 give 1.75. Each
          ' Taxable flag is set when its amount is non-zero.
          .setFieldValue("SalesTaxAmount", (.getFieldValue("SalesTax1Amount", CType(0, Double)) + .getFieldValue("SalesTax2Amount", CType(0, Double))))

          If .getFieldValue("SalesTax1Amount", CType(0, Double)) <> 0.00 Then .setFieldValue("Taxable", 1)
          If .getFieldValue("SalesTax2Amount", CType(0, Double)) <> 0.00 Then .setFieldValue("Taxable2", 1)

          If projectKey > 0 And intTaskKey > 0 Then
            ' Cases are tested in order: -1, -2 and -3 give specific messages, any other value of
            ' 0 or less is reported as an invalid task, and positive values pass.
            Select Case f.ValidTaskPercentComplete("'tExpenseReceipt", .getFieldValue("ExpenseReceiptKey", CType(0, Int64)), "", intTaskKey, .getFieldValue("UserKey"))
              Case -1 : .addRowError("The Task ID is invalid")
              Case -2 : .addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
              Case -3 : .addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
              Case Is <= 0 : .addRowError("The Task ID is invalid")
            End Select
          End If

          .validBoolean("PaperReceipt")
          .validNumber("ActualQty", 0.0)
          .validNumber("ActualUnitCost", 0.0)
          .validNumber("ActualCost", 0.0)
          .validNumber("Markup", 0.0)
          .validNumber("UnitRate", 0.0)
          .validNumber("GrossAmount", 0.0)
          .validBoolean("Billable")
          .validLength("Comments", 500)

          ' The project-currency cost and billable cost are derived from ActualCost and
          ' GrossAmount using the line's two exchange-rate fields, and updateLine later sends them
          ' as PTotalCost and BillableCost.
          Dim pTotalCost As Double = .convertLineAmount("ActualCost", "ExchangeRate", "PExchangeRate")
          Dim billableCost As Double = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")

          .setFieldValue("PTotalCost", pTotalCost)
          .setFieldValue("BillableCost", billableCost)
        End If
      End With

      Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Checks required fields after prepImport. A header needs EnvelopeNumber and UserKey; a line
    ''' needs ExpenseDate and Description, ItemKey when RequireItems is set, and TaskKey only when a
    ''' project is set and RequireTasks is on. Returns True when no row errors exist.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
      With validation
        If .fieldScope = Validation.ValidationFieldScope.Header Then
          .required("EnvelopeNumber")
          .required("UserKey")
        Else
          .required("ExpenseDate")
          .required("Description")
          If CType(.rights.Pref("RequireItems"), Boolean) Then .required("ItemKey")
          If .getFieldValue("ProjectKey", CType(0, Int64)) > 0 Then
            If CType(.rights.Pref("RequireTasks"), Boolean) Then .required("TaskKey")
          End If
        End If
      End With

      Return Not validation.rowErrorsExist
    End Function


  End Class

End Namespace
