' Handles billing requests that arrive as ASObject payloads: batch and invoice upkeep, invoice
' line edits, batch-wide invoice generation, pulling activation counts from remote servers,
' emailing and printing invoices, card charging, payment reconciliation and sales tax. The public
' methods follow one pattern: initRequest, a right check, parameters added to d after
' RemoveParameters, one or more stored procedures, then setResponse. Failures are usually recorded
' through appendError codes instead of being thrown to the caller. Payment paths meet in
' PostPaymentProcessing, which compares the invoice before and after payment and then raises
' follow-up issues, prepay records and paid-invoice emails. SendEmail and UpdateComment keep a
' running trail in the invoice Comment column, and LogMessage appends lines to a text log.
Imports System.Web.HttpContext
Imports GALTEVIO.Framework
Imports MELVOTRO.Modules.JaldeLio
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters

Namespace WJAPP.Modules.JaldeLio
  ''' <summary>
  ''' The methods share the parameter list on d, so each sequence of calls begins with
  ''' RemoveParameters. The places that skip it reuse parameters that earlier steps already added,
  ''' so reordering those calls changes what the procedures receive.
  ''' </summary>
  Public Class BillingX
    Inherits TransactionEntryBase

    ''' <summary>
    ''' loadInvoice stores the invoice row here, and only when line items are requested as well. It
    ''' starts as an empty ASObject, so it is never Nothing before that first load.
    ''' </summary>
    Private originalInvoiceObj As New ASObject

#Region "Dashboard"

    ''' <summary>
    ''' Opening call for the billing screen: it sets up the package state and then returns the batch
    ''' list for the current calendar year under the name "batches".
    ''' </summary>
    Public Function loadDashboard(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      packageSetup(data)

      ' The dashboard always starts on the current year. Other years come later through loadBatch.
      getBatchList(Now.Year)

      Return setResponse()
    End Function

#End Region

#Region "Batch"
    Public Function loadBatch(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      ' A blank or missing "year" falls back to the current year, so a first request that sends no
      ' year gets the same list as the dashboard.
      getBatchList(u.OverrideBlank(parms.Item("year"), Now.Year))

      Return setResponse()
    End Function

    ''' <summary>
    ''' Shared by loadDashboard and loadBatch. It adds the batch list for the given year to the
    ''' response as "batches", so both callers return data of the same shape.
    ''' </summary>
    Private Sub getBatchList(ByVal year As Int64)
      Dim dt As DataTable

      d.RemoveParameters()
      d.AddParameter("@BatchYear", year)
      dt = d.ExecuteDataTable("sptBatchGetList")
      addTable(dt, "batches")

    End Sub

    Public Function getBatch(ByVal request As ASObject) As ASObject
      Dim dt As DataTable
      ' Passed to packageSetup as the set of rights the client should learn about for the batch
      ' screen: edit, delete and system admin.
      Dim adminRights = "bill_invoicingedit,bill_invoicingdelete,sys_admin"

      If Not initRequest(request) Then Return response
      packageSetup(data, , adminRights)

      d.RemoveParameters()
      d.AddParameter("@BatchKey", parms.Item("batchKey"))

      ' The batch key arrives straight from the request without a default, so a missing key is
      ' passed on to sptBatchGet as-is.
      dt = d.ExecuteDataTable("sptBatchGet")
      addTable(dt, "batch")

      Return setResponse()

    End Function

    ''' <summary>
    ''' Saves edited batch header fields. It needs bill_invoicingedit. Any exception from building
    ''' parameters or from the procedure becomes error "-100", and the response is still returned
    ''' normally.
    ''' </summary>
    Public Function updateBatch(ByVal request As ASObject) As ASObject
      Dim batchObj As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batchObj = parms("batch")

      Try
        d.RemoveParameters()
        ' A missing BatchKey is sent with the fallback value 0 given as the second argument.
        d.AddParameter("@BatchKey", u.DBValue(batchObj("BatchKey"), 0))
        d.AddParameter("@BatchDate", u.DBValue(batchObj("BatchDate")))
        d.AddParameter("@DefaultComment", u.DBValue(batchObj("DefaultComment")))
        d.AddParameter("@BillingMonth", u.DBValue(batchObj("BillingMonth")))
        d.AddParameter("@BillingYear", u.DBValue(batchObj("BillingYear")))
        d.ExecNonQuery("sptBatchUpdate")

      Catch ex As Exception
        appendError("-100")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Creates a batch from the client's header fields. It needs bill_invoicingedit, and any
    ''' exception becomes error "-101".
    ''' </summary>
    Public Function addNewBatch(ByVal request As ASObject) As ASObject
      Dim batchObj As ASObject
      Dim newBatchKey As Int64 = 0

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batchObj = parms("batch")

      Try
        d.RemoveParameters()
        d.AddParameter("@BatchDate", u.DBValue(batchObj("BatchDate")))
        d.AddParameter("@DefaultComment", u.DBValue(batchObj("DefaultComment")))
        d.AddParameter("@BillingMonth", u.DBValue(batchObj("BillingMonth")))
        d.AddParameter("@BillingYear", u.DBValue(batchObj("BillingYear")))
        ' Declares the output parameter that sptBatchInsert fills with the new row's identity,
        ' read back below.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptBatchInsert")

        newBatchKey = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)

      Catch ex As Exception
        appendError("-101")

      End Try

      Return setResponse()

    End Function


    ''' <summary>
    ''' Copies an existing batch through sptBatchCopy, passing the old key, the current user and a
    ''' component label for the audit columns. The new batch key travels back to the client through
    ''' addIdentity.
    ''' </summary>
    Public Function copyBatch(ByVal request As ASObject) As ASObject
      'Calls wrapper sproc that determines next month info, then calls original sptBatchAdd sproc passing
      Dim batchObj As ASObject
      Dim newBatchKey As Int64 = 0
      Dim accessDenied As Boolean = False

      If Not initRequest(request) Then Return response

      Try
        batchObj = parms("batch")
        d.RemoveParameters()
        d.AddParameter("@OldBatchKey", SqlDbType.Int, 16, u.DBValue(batchObj("BatchKey")))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "Billing.vb - CopyBatch - sptBatchCopy")
        d.AddParameter("@NewBatchKey", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptBatchCopy")

        ' Only checked when d reports no errors. A return of -1 maps to "-102" and any other
        ' negative to "-103"; a zero or positive result means the copy succeeded and the output
        ' key is valid.
        If d.ErrorCount = 0 Then
          If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
              appendError("-102")
            Else
              appendError("-103")
            End If
          Else
            newBatchKey = d.GetParameterValue("@NewBatchKey")
          End If
        End If

        ' Runs on success and failure alike. When the copy failed, newBatchKey is still 0, so the
        ' client receives 0 as the identity.
        addIdentity(newBatchKey)

      Catch ex As Exception
        appendError("-104")

      End Try

      Return setResponse()

    End Function

#End Region

#Region "Invoice"
    ''' <summary>
    ''' Aging is loaded for companyKey, the context the request was initialised with. No key from
    ''' the request is used.
    ''' </summary>
    Public Function loadInvoiceAging(ByVal request As ASObject) As ASObject
      Dim dt As DataTable

      If Not initRequest(request) Then Return response

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      dt = d.ExecuteDataTable("sptInvoiceAgingGet")
      addTable(dt, "invoiceAging")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one invoice header and, unless invoiceOnly is set, its line items and activations. It
    ''' needs bill_invoicing. The form setup is done only on the first load, when "loaded" is not
    ''' yet set.
    ''' </summary>
    Public Function loadInvoice(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      If Not loaded("loaded") Then packageSetup(data, "InvoiceEditFormState", "bill_invoicing,bill_invoicingedit,bill_invoicingdelete")
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      Dim invoiceOnly As Boolean = False

      ' A blank invoiceOnly flag is treated as False, which returns the full invoice with lines
      ' and activations.
      invoiceOnly = u.OverrideBlank(parms.Item("invoiceOnly"), False)

      d.RemoveParameters()
      d.AddParameter("@InvoiceKey", parms.Item("invoiceKey"))
      data.Item("invoice") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

      ' The stored card number is decrypted and masked before the row goes to the client. For
      ' example, a decrypted "4111222233334444" becomes "**** **** **** 4444". A blank number is
      ' left as it is.
      Dim existingCCNumber = u.OverrideBlank(data.Item("invoice")("CCNumber"))
      If (existingCCNumber.Length > 0) Then
        Dim convertedCCNumber = u.Decrypt(data.Item("invoice")("CCNumber"), True)
        data.Item("invoice")("CCNumber") = "**** **** **** " + convertedCCNumber.Substring(convertedCCNumber.Length - 4)
      End If

      ' The full load also copies PaidReference and DatePaid into the user's AppSession, with
      ' blanks when they are null, so later steps in the same session can read the values from
      ' before the edit.
      If Not invoiceOnly Then
        'Hack for New Invoice - begin
        Dim sess1 As New AppSession("user", userKey)

        sess1.setValue("PaidReference", u.OverrideNull(data.Item("invoice")("PaidReference"), ""))
        sess1.setValue("DatePaid", u.OverrideNull(data.Item("invoice")("DatePaid"), ""))

        'Hack for New Invoice - end

        data.Item("lineitems") = d.ExecuteDataTable("sptInvoiceLineGetList")
        ' This and the line-item query just above run without RemoveParameters. Both reuse the
        ' @InvoiceKey added for sptInvoiceGet, so they must stay after that call and before any
        ' other parameter reset.
        data.Item("activations") = d.ExecuteDataTable("sptInvoiceGetActivations")

        ' Holds on to the loaded header. It is assigned only on the full-load path.
        originalInvoiceObj = data.Item("invoice")

      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Returns every invoice in the given batch as "invoices", using the raw batchKey from the
    ''' request.
    ''' </summary>
    Public Function loadInvoicesForBatch(ByVal request As ASObject) As ASObject
      Dim dt As DataTable
      If Not initRequest(request) Then Return response

      d.RemoveParameters()
      d.AddParameter("@BatchKey", parms.Item("batchKey"))
      dt = d.ExecuteDataTable("sptInvoiceGetList")
      addTable(dt, "invoices")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Saves an edited invoice header, then runs the post-payment steps if this edit added a
    ''' payment. It needs bill_invoicingedit. A snapshot of the row before the update is taken
    ''' first, so PostPaymentProcessing can tell whether a payment was just added.
    ''' </summary>
    Public Function updateInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject, oldInvoice As ASObject = Nothing
      Dim longNotes As String

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")

      ' The snapshot is only read for existing invoices (key above 0). For a new invoice,
      ' oldInvoice stays Nothing.
      If invoice.Item("InvoiceKey") > 0 Then
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
        oldInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))
      End If

      Try
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
        d.AddParameter("@BatchKey", u.DBValue(invoice.Item("BatchKey"), 0))
        d.AddParameter("@CompanyKey", u.DBValue(invoice.Item("CompanyKey"), 0))
        d.AddParameter("@InvoiceType", u.DBValue(invoice.Item("InvoiceType"), 0))
        d.AddParameter("@InvoiceNumber", u.DBValue(invoice.Item("InvoiceNumber")))
        d.AddParameter("@InvoiceCreationDate", u.DBValue(invoice.Item("InvoiceCreationDate")))
        d.AddParameter("@InvoiceDate", u.DBValue(invoice.Item("InvoiceDate")))
        d.AddParameter("@HeaderComment", u.DBValue(invoice.Item("HeaderComment")))
        ' Numeric fields fall back to 0 when missing. Text and date fields pass through DBValue
        ' without a fallback.
        d.AddParameter("@InvoiceAmount", u.DBValue(invoice.Item("InvoiceAmount"), 0))
        d.AddParameter("@CommissionAmount", u.DBValue(invoice.Item("CommissionAmount"), 0))
        d.AddParameter("@AppCommission", u.DBValue(invoice.Item("AppCommission"), 0))
        d.AddParameter("@PaidReference", u.DBValue(invoice.Item("PaidReference")))
        d.AddParameter("@Emailed", u.DBBoolValue(invoice.Item("Emailed")))
        d.AddParameter("@CollectionComment", u.DBValue(invoice.Item("CollectionComment")))
        d.AddParameter("@Comment", u.DBValue(invoice.Item("Comment")))
        d.AddParameter("@PaymentType", u.DBValue(invoice.Item("PaymentType")))
        d.AddParameter("@DatePaid", u.DBValue(invoice.Item("DatePaid")))
        d.AddParameter("@TrainingHours", u.DBValue(invoice.Item("TrainingHours"), 0))
        d.AddParameter("@ReconciliationDate", u.DBValue(invoice.Item("ReconciliationDate")))
        d.AddParameter("@InvoiceIssuesKey", u.DBValue(invoice.Item("InvoiceIssuesKey"), 0))
        d.AddParameter("@DeclinedCount", u.DBValue(invoice.Item("DeclinedCount"), 0))
        d.AddParameter("@Quote", u.DBBoolValue(invoice.Item("Quote")))
        d.AddParameter("@SalesTaxDocDate", u.DBValue(invoice.Item("SalesTaxDocDate")))
        d.AddParameter("@SalesTaxDate", u.DBValue(invoice.Item("SalesTaxDate")))
        d.AddParameter("@UserKey", userKey)
        ' Fixed label written with the user key so the procedure can record who made the change
        ' and from which screen.
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdate")
        d.ExecNonQuery("sptInvoiceUpdate")

        ' Negative return codes map to client error codes. Codes other than -1 and -2 all become
        ' "-112". On success, no error is added.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -1 ' not found
              appendError("-110")
            Case -2 ' newer record exists
              appendError("-111")
            Case Else
              appendError("-112")
          End Select

        Else

          ' The invoice is read back after the update, so PostPaymentProcessing works on the
          ' values as the database stored them rather than on what the client sent.
          d.RemoveParameters()
          d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
          invoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

          ' True asks PostPaymentProcessing to email the paid invoice when the invoice allows it.
          ' Of the callers here, only this path passes True.
          PostPaymentProcessing(invoice, oldInvoice, True)

        End If

      Catch ex As Exception
        appendError("-113")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one invoice. It needs bill_invoicingdelete, which is a separate right from edit. Any
    ''' negative return becomes "-114", and an exception becomes "-115".
    ''' </summary>
    Public Function deleteInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingdelete", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")

      Try
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", invoice.Item("InvoiceKey"))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Delete - sptInvoiceDelete")
        d.ExecNonQuery("sptInvoiceDelete")

        If d.ReturnValue < 0 Then
          appendError("-114")
        End If

      Catch ex As Exception
        appendError("-115")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Prepares the add-module form. It stamps the current UTC time as "start" and requests the
    ''' line list for InvoiceKey 0, because no invoice exists yet for the lines being added.
    ''' </summary>
    Public Function loadAddModule(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()
      Dim startTime As DateTime = Now.ToUniversalTime

      data.Item("start") = startTime

      d.RemoveParameters()
      d.AddParameter("@InvoiceKey", 0)
      data.Item("lineitems") = d.ExecuteDataTable("sptInvoiceLineGetList")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Entry point for creating an invoice with its first lines. It needs bill_invoicingedit. The
    ''' work is done in insertInvoice, which also fills data with the new key and number.
    ''' </summary>
    Public Function newInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject
      Dim items As Object

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")
      items = parms.Item("lineItems")

      insertInvoice(invoice, items)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Creates an invoice header with the next free invoice number and zeroed amounts, then inserts
    ''' each supplied line under the new key. The client reads the new key and number from data as
    ''' "invoiceKey" and "invoiceNum". Any exception becomes "-118".
    ''' </summary>
    Public Function insertInvoice(ByVal invoice As ASObject, ByVal lineItems As Object) As ASObject
      Try
        'Find Next Invoice Number
        Dim nextAvailableInvoiceQuery As String = "Select Max(InvoiceNumber) as NextNum from tInvoice"
        Dim NextNum As String
        ' The next number is the highest existing InvoiceNumber plus one. If the highest is 20457,
        ' the new invoice gets 20458. A null maximum, as in an empty table, gives 20000 + 1 =
        ' 20001. If no row comes back at all, the number is 20000.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, nextAvailableInvoiceQuery)
        If d.Populated Then
          NextNum = u.OverrideNull(dr.Item("NextNum"), 20000) + 1
        Else
          NextNum = 20000
        End If

        'Create the Header
        d.RemoveParameters()
        d.AddParameter("@BatchKey", u.DBValue(invoice.Item("BatchKey"), 0))
        d.AddParameter("@CompanyKey", u.DBValue(invoice.Item("CompanyKey"), 0))
        d.AddParameter("@InvoiceType", u.DBValue(invoice.Item("InvoiceType"), 0))

        ' The number is computed in code rather than by the insert procedure, so two inserts
        ' running at the same moment can read the same maximum.
        d.AddParameter("@InvoiceNumber", NextNum)
        ' The invoice date is set from MyBase.Today as a short date string, not from the client.
        d.AddParameter("@InvoiceDate", MyBase.Today.ToShortDateString)
        d.AddParameter("@HeaderComment", u.DBValue(invoice.Item("HeaderComment")))
        ' Totals, payment fields and counters start at zero or null. Amounts build up later from
        ' the inserted lines.
        d.AddParameter("@InvoiceAmount", 0)
        d.AddParameter("@CommissionAmount", 0)
        d.AddParameter("@AppCommission", 0)
        d.AddParameter("@PaidReference", DBNull.Value)
        d.AddParameter("@Emailed", 0)
        d.AddParameter("@CollectionComment", DBNull.Value)
        d.AddParameter("@Comment", DBNull.Value)
        d.AddParameter("@PaymentType", DBNull.Value)
        d.AddParameter("@DatePaid", DBNull.Value)
        d.AddParameter("@TrainingHours", 0)
        d.AddParameter("@ReconciliationDate", DBNull.Value)
        d.AddParameter("@InvoiceIssuesKey", DBNull.Value)
        d.AddParameter("@DeclinedCount", 0)
        d.AddParameter("@Quote", u.DBValue(invoice.Item("Quote")))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.add - Insert - sptInvoiceInsert")
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptInvoiceInsert")

        ' A -1 return maps to "-116" and any other negative to "-117". In either case no lines are
        ' inserted.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -1 ' not found
              appendError("-116")
            Case Else
              appendError("-117")
          End Select
        Else
          ' A missing identity falls back to 0. That key is still returned and stamped on every
          ' line below.
          Dim lNewID As Integer = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
          data.Item("invoiceKey") = lNewID
          data.Item("invoiceNum") = NextNum

          ' The caller's invoice object is updated in place with the new key.
          invoice.Item("InvoiceKey") = lNewID

          'Now insert each Line item
          If lineItems.Length > 0 Then
            ' One ASObject is reused for every line. Each pass overwrites ProductCode, Amount,
            ' Subject and InvoiceKey before calling insertLine. This works because insertLine
            ' reads the values straight away. The object never gets a LevelKey, so insertLine
            ' skips its company-level step for these lines.
            Dim lineItem As New ASObject
            Dim item As Object

            For Each item In lineItems
              lineItem("ProductCode") = item("ProductCode")
              lineItem("Amount") = item("Amount")
              lineItem("Subject") = item("Subject")
              lineItem("InvoiceKey") = lNewID
              insertLine(lineItem)
            Next
          End If

        End If

      Catch ex As Exception
        appendError("-118")

      End Try

      Return setResponse()
    End Function
#End Region

#Region "Invoice Line Items"

    ''' <summary>
    ''' Applies the client's batched line edits. The "lines" payload is wrapped in a DataManager,
    ''' and updateDM receives insertLine, updateLine and deleteLine as callbacks. The key map that
    ''' updateDM returns is sent back as "keyMap", so the client can match its temporary rows to
    ''' saved ones.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
      Dim dm As DataManager
      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()
      ' Skipped when initRequest or earlier steps have already recorded errors. In that case no
      ' line is touched and only the errors are returned.
      If Not errorsExist Then
        dm = New DataManager(parms("lines"))
        response("keyMap") = updateDM(dm, "lines", "InvoiceKey", AddressOf insertLine, AddressOf updateLine, AddressOf deleteLine)
      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Overrides the base delete entry. It only initialises the request and returns the response;
    ''' line deletes go through updateData instead.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      Return setResponse()

    End Function

    ''' <summary>
    ''' Updates one invoice line. When the saved line is level-billed, it also writes the company
    ''' level record. It always returns lAffectedOrder, which is never assigned, so the value is 0.
    ''' </summary>
    Private Function updateLine(ByVal item As ASObject) As Int64
      Dim lAffectedOrder As Int64
      Dim dr As DataRow, lLevelBilling As Integer, lCompanyLevelKey As Integer

      Try
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", u.DBValue(item.Item("InvoiceLineKey")))
        d.AddParameter("@InvoiceKey", u.DBValue(item.Item("InvoiceKey")))
        d.AddParameter("@ProductCode", u.DBValue(item.Item("ProductCode")))
        d.AddParameter("@Subject", u.DBValue(item.Item("Subject")))
        d.AddParameter("@Amount", u.DBValue(item.Item("Amount")))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - UpdateLine - sptInvoiceLineUpdate")
        d.ExecNonQuery("sptInvoiceLineUpdate")

        ' -1 maps to "-119" and -2 maps to "-111", the same code the invoice update uses for -2.
        ' Other negative values add no error.
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then appendError("-119")
          If d.ReturnValue = -2 Then appendError("-111")

        Else

          d.RemoveParameters()
          d.AddParameter("@InvoiceLineKey", u.DBValue(item.Item("InvoiceLineKey")))
          dr = d.ExecuteDataRow("sptInvoiceLineGet")

          If d.Populated Then

            ' The saved line is read back to get LevelBilling. A null value counts as 0, which
            ' skips the company-level work.
            lLevelBilling = CInt(u.OverrideNull(dr.Item("LevelBilling"), 0))

            If lLevelBilling > 0 Then
              d.RemoveParameters()
              d.AddParameter("@InvoiceLineKey", u.DBValue(item.Item("InvoiceLineKey")))
              ' Looks up the existing company level record for this line by line key.
              dr = d.ExecuteDataRow("sptCompanyLevelGet")

              If d.Populated Then
                If dr IsNot Nothing Then lCompanyLevelKey = CInt(u.OverrideNull(dr.Item("CompanyLevelKey"), 0))
              End If

              ' If the lookup found no row, lCompanyLevelKey keeps its default of 0 and that value
              ' is sent to sptCompanyLevelUpdate.
              d.RemoveParameters()
              d.AddParameter("@CompanyLevelKey", lCompanyLevelKey)
              d.AddParameter("@InvoiceLineKey", u.DBValue(item.Item("InvoiceLineKey")))
              d.AddParameter("@LevelKey", item.Item("LevelKey"))
              d.AddParameter("@Users", u.OverrideNull(item.Item("UserCount"), 0))
              ' A missing Percentage falls back to 18, and a missing UserCount falls back to 0.
              ' insertLine uses the same defaults.
              d.AddParameter("@Percentage", u.OverrideNull(item.Item("Percentage"), 18))
              d.ExecNonQuery("sptCompanyLevelUpdate")

            End If

          End If

        End If

      Catch ex As Exception
        appendError("-120")

      End Try

      Return lAffectedOrder

    End Function

    ''' <summary>
    ''' Deletes one line by key. -1 maps to "-121" and -2 maps to "-111". Like the other line
    ''' callbacks, it returns 0.
    ''' </summary>
    Private Function deleteLine(ByVal item As ASObject) As Int64
      Dim lAffectedOrder As Int64

      Try
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", u.DBValue(item.Item("InvoiceLineKey")))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Delete - sptInvoiceLineDelete")
        d.ExecNonQuery("sptInvoiceLineDelete")

        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then appendError("-121")
          If d.ReturnValue = -2 Then appendError("-111")

        End If

      Catch ex As Exception
        appendError("-122")

      End Try

      Return lAffectedOrder

    End Function

    ''' <summary>
    ''' Inserts one line. For level-billed lines, it also creates the company level record. The new
    ''' line key is left in data as "invoicelinekey", so the last inserted key is visible to the
    ''' client.
    ''' </summary>
    Private Function insertLine(ByVal item As ASObject) As Int64
      Dim lAffectedOrder As Int64

      Try
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", u.DBValue(item.Item("InvoiceKey")))
        d.AddParameter("@ProductCode", u.DBValue(item.Item("ProductCode")))
        d.AddParameter("@Subject", u.DBValue(item.Item("Subject")))
        ' A blank Amount becomes 0.0 rather than being sent as an empty value.
        d.AddParameter("@Amount", u.OverrideBlank(item.Item("Amount"), 0.0, ""))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Insert - sptInvoiceLineInsert")
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptInvoiceLineInsert")

        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then appendError("-123")
          If d.ReturnValue = -2 Then appendError("-111")

        Else
          Dim dr As DataRow, iLevelBilling As Integer

          ' The identity is stored in data first, so the read-back and the company-level insert
          ' below can both use it.
          data.Item("invoicelinekey") = d.GetParameterValue("@oIdentity")

          d.RemoveParameters()
          d.AddParameter("@InvoiceLineKey", data.Item("invoicelinekey"))
          dr = d.ExecuteDataRow("sptInvoiceLineGet")

          ' Level records are written only when the caller supplied a LevelKey. Lines added
          ' through insertInvoice have none, so they never get a level record here, even if
          ' LevelBilling is set.
          If d.Populated And item.ContainsKey("LevelKey") Then
            iLevelBilling = CInt(u.OverrideNull(dr.Item("LevelBilling"), 0))

            If iLevelBilling > 0 Then
              d.RemoveParameters()
              ' CompanyLevelKey 0 is passed because the new line has no company level record yet.
              d.AddParameter("@CompanyLevelKey", 0)
              d.AddParameter("@InvoiceLineKey", data.Item("invoicelinekey"))
              d.AddParameter("@LevelKey", u.OverrideBlank(item.Item("LevelKey"), 0, ""))
              d.AddParameter("@Users", u.OverrideNull(item.Item("UserCount"), 0))
              d.AddParameter("@Percentage", u.OverrideNull(item.Item("Percentage"), 18))
              d.ExecNonQuery("sptCompanyLevelUpdate")
            End If

          End If

        End If

      Catch ex As Exception
        appendError("-124")

      End Try

      Return lAffectedOrder

    End Function
#End Region

#Region "Batch/Invoice Processing"

    ''' <summary>
    ''' Asks the hosted database to back up one company. It needs only bill_invoicing. It uses its
    ''' own DAL built from the HostedConnectionString setting rather than d.
    ''' </summary>
    Public Function backupDB(ByVal request As ASObject) As ASObject
      Dim hdl As DAL
      Dim bSocket As Boolean

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      Try
        'start a connection to AMB server

        hdl = New DAL(u.GetAppSetting("HostedConnectionString"))

        bSocket = False

        'Now tell the AMB server to backup its DB
        hdl.RemoveParameters()
        hdl.AddParameter("@CompanyKey", parms.Item("companyKey"))
        ' The backup path setting is passed through EndsWith with a backslash before it reaches
        ' the procedure.
        hdl.AddParameter("@BackupPath", u.EndsWith(u.GetAppSetting("BackupPath"), "\"))
        hdl.ExecNonQuery("spCompanyBackup")

        ' Errors from the hosted call are returned as a row-level message with the DAL's HTML
        ' error text. Exceptions map to "-190".
        If hdl.ErrorCount <> "0" Then
          appendError("Backup Database Error: " & hdl.ErrorsHTML, "row", "", "")
        End If

        hdl = Nothing

      Catch ex As Exception
        appendError("-190")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Builds the detail rows for one invoice in a batch through sptBatchGenerateDetail. It needs
    ''' bill_invoicingedit, and exceptions become "-140".
    ''' </summary>
    Public Function generateDetail(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")

      Try
        d.RemoveParameters()
        d.AddParameter("@BatchKey", invoice.Item("BatchKey"))
        d.AddParameter("@CompanyKey", invoice.Item("CompanyKey"))
        d.AddParameter("@InvoiceKey", invoice.Item("InvoiceKey"))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateDetail - sptBatchGenerateDetail")
        d.ExecNonQuery("sptBatchGenerateDetail")

      Catch ex As Exception
        appendError("-140")

      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Generates one company's invoice in a batch. InvoiceType 1 and a BackupCost of 0 are fixed.
    ''' There is no try block, so an exception from the procedure is not turned into an error code
    ''' here.
    ''' </summary>
    Public Function generateInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject, batch As ASObject, company As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      company = parms.Item("company")
      batch = parms.Item("batch")

      d.RemoveParameters()
      d.AddParameter("@BatchKey", batch.Item("BatchKey"))
      d.AddParameter("@CompanyKey", company.Item("CompanyKey"))
      d.AddParameter("@InvoiceType", 1)
      d.AddParameter("@BackupCost", 0)
      d.ExecNonQuery("sptBatchGenerateInvoice")

      Return setResponse()
    End Function

    Public Function generateInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      ' Batch-wide generation can run for a long time, so the command timeout is raised before the
      ' call. The same setting appears in each generate method that follows.
      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateInvoices - sptBatchGenerateInvoices")
      d.ExecNonQuery("sptBatchGenerateInvoices")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Same flow as generateInvoices, but it runs the annual-invoice procedure for the batch.
    ''' </summary>
    Public Function generateAnnualInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateAnnualInvoices - sptBatchGenerateAnnualInvoices")
      d.ExecNonQuery("sptBatchGenerateAnnualInvoices")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Same flow as generateInvoices, but it runs the hosted-invoice procedure for the batch.
    ''' </summary>
    Public Function generateHostedInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateHostedInvoices - sptBatchGenerateHostedInvoices")
      d.ExecNonQuery("sptBatchGenerateHostedInvoices")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the annual SMA procedure for the batch. The batch is read before the right check, but
    ''' nothing is written until the check passes.
    ''' </summary>
    Public Function generateAnnualSMAInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response

      batch = parms.Item("batch")

      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit- GenerateAnnualSMA - sptBatchGenerateAnnualSMA")
      d.ExecNonQuery("sptBatchGenerateAnnualSMA")

      Return setResponse()
    End Function

    Private Function GetFileStorageFromServer(ByVal sServerAddress As String, ByVal lHostedKey As Int64, ByVal Port As Short, ByVal UseSSL As Boolean) As Double

      Return 0

    End Function

    ''' <summary>
    ''' Same flow as generateInvoices, but it runs the new-purchase procedure for the batch.
    ''' </summary>
    Public Function generateNewPurchaseInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateNewPurchaseInvoices - sptBatchGenerateNewPurchaseInvoices")
      d.ExecNonQuery("sptBatchGenerateNewPurchaseInvoices")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Same flow as generateInvoices, but it runs the custom-invoice procedure, with typed
    ''' parameters for the user and component label.
    ''' </summary>
    Public Function generateCustomInvoices(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      d.CommandTimeOut = 6000
      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateCustomInvoices - sptBatchGenerateCustomInvoices")
      d.ExecNonQuery("sptBatchGenerateCustomInvoices")

      Return setResponse()
    End Function
#End Region

    ''' <summary>
    ''' Deletes a batch. It needs the separate bill_invoicingadmindelete right. Only a -1 return,
    ''' when d reports no errors, becomes "-105"; other negative returns pass silently.
    ''' </summary>
    Public Function deleteBatch(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicingadmindelete", True) Then Return setResponseAccessDenied()

      batch = parms.Item("batch")

      d.RemoveParameters()
      d.AddParameter("@BatchKey", u.DBValue(batch.Item("BatchKey")))
      d.ExecNonQuery("sptBatchDelete")

      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            appendError("-105")
          End If

        End If

      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the servers holding activations for a batch as "serverList". The client then calls
    ''' getActivationsForServer once per server.
    ''' </summary>
    Public Function getServersForActivations(ByVal request As ASObject) As ASObject
      Dim dt As DataTable
      Dim batch As ASObject

      If Not initRequest(request) Then Return response
      batch = parms.Item("batch")

      d.RemoveParameters()
      d.AddParameter("@BatchKey", batch.Item("BatchKey"))
      dt = d.ExecuteDataTable("sptServerGetList2")
      addTable(dt, "serverList")

      Return setResponse()

    End Function

    ''' <summary>
    ''' Fetches one hosted invoice's activations from its server through ToolsX.callServer. It
    ''' stores the rows that belong to the invoice's HostedKey under the batch, then logs an update
    ''' against the invoice. Any exception is logged with its stack trace and becomes "-161".
    ''' </summary>
    Public Function GetActivationsFromServer(ByVal request As ASObject) As ASObject
      ' Call server to get list of all activations and insert those related to this batch
      Dim bjd As ASObject
      Dim invoice As ASObject
      Dim sDate1 As String
      Dim sDate2 As String
      Dim ldate3 As Date
      Dim lServerKey As Int64
      Dim lHostedKey As Int64
      Dim lBatchKey As Int64
      Dim bUseSSL As Boolean
      Dim sServerAddress As String
      Dim oParms As New ASObject
      Dim OJson = New WJsonSerializer
      Dim date3 As Date
      Dim sHTTPPrefix As String
      Dim sPort As String
      Dim oTools As ToolsX
      Dim oRet As ASObject

      If Not initRequest(request) Then Return response

      invoice = parms.Item("invoice")
      ' Builds the end of the billing month. For BillingMonth 2 and BillingYear 2024, the string
      ' "2/29/2024" becomes a date (parsed with the current culture's format), plus one day gives
      ' 3/1/2024 00:00, and minus one minute gives 2/29/2024 23:59. That result is sent as Date1.
      sDate1 = invoice.Item("BillingMonth") & "/" & DateTime.DaysInMonth(invoice.Item("BillingYear"), invoice.Item("BillingMonth")) & "/" & invoice.Item("BillingYear")
      date3 = sDate1
      date3 = date3.AddDays(1)
      date3 = date3.AddMinutes(-1)
      sDate1 = date3.ToString

      ' Date2 is the first day of the billing month in month/day/year order, for example
      ' "2/1/2024".
      sDate2 = invoice.Item("BillingMonth") & "/1/" & invoice.Item("BillingYear")
      lServerKey = u.OverrideNull(invoice.Item("ServerKey"), 0)
      ' An invoice with no server key stops here with "-160", before any remote call is made.
      If lServerKey = 0 Then
        appendError("-160")
        Return setResponse()
      End If
      lHostedKey = invoice.Item("HostedKey")
      lBatchKey = invoice.Item("BatchKey")
      bUseSSL = u.DBBool(invoice.Item("UseSSL"))
      sServerAddress = invoice.Item("Address")
      LogMessage("GetActivationsFromServer - HostedKey: " & lHostedKey)
      LogMessage("GetActivationsFromServer - BatchKey: " & lBatchKey)
      LogMessage("GetActivationsFromServer - UseSSL: " & bUseSSL)
      LogMessage("GetActivationsFromServer - ServerAddress: " & sServerAddress)

      'Get list of ALL activations!
      sPort = ""
      If bUseSSL Then
        sHTTPPrefix = "https://"
      Else
        sHTTPPrefix = "http://"
      End If

      ' Only a non-80 port is added as a suffix, for example ":8080".
      If invoice.Item("Port") <> 80 Then
        sPort = ":" & invoice.Item("Port").ToString
      End If

      oParms.Item("Date1") = sDate1
      oParms.Item("Date2") = sDate2

      Try
        oTools = New ToolsX
        ' callServer receives the invoice itself, which carries the server fields, plus the two
        ' dates in oParms. A Nothing result is logged and nothing is inserted.
        oRet = oTools.callServer(invoice, "GetActivations", oParms)

        If oRet Is Nothing Then
          LogMessage("Return from GetActivations is nothing")
        Else
          LogMessage("Return from GetActivations is " & oRet.ToString)
          ' Rows are only processed when the returned table is non-empty. The update-log entry
          ' below is also skipped when the table is empty.
          If oRet.Item("data").Item("table").Length > 0 Then

            d.RemoveParameters()

            For Each bjd In oRet.Item("data").Item("table")

              ' A row belongs to this invoice when its OwnerCompanyKey equals HostedKey, with
              ' CompanyKey used when OwnerCompanyKey is null, and 0 when both are null. Rows for
              ' other companies on the same server are ignored.
              If u.OverrideNull(bjd.Item("OwnerCompanyKey"), u.OverrideNull(bjd.Item("CompanyKey"), 0)) = lHostedKey Then

                d.RemoveParameters()
                d.AddParameter("@BatchKey", u.DBValue(lBatchKey))
                d.AddParameter("@HostedKey", u.DBValue(u.OverrideNull(bjd.Item("OwnerCompanyKey"), u.OverrideNull(bjd.Item("CompanyKey"), 0))))
                d.AddParameter("@ServerKey", lServerKey)
                d.AddParameter("@UserName", u.DBValue(bjd.Item("FirstName") & " " & bjd.Item("LastName")))
                d.AddParameter("@DateActivated", u.DBValue(bjd.Item("DateActivated")))
                d.AddParameter("@DateDeactivated", u.DBValue(bjd.Item("DateDeactivated")))
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptActivationsInsert")

              End If

            Next

            ' Records one update-log entry with action "U" for the invoice after all matching rows
            ' are inserted.
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey")))
            d.AddParameter("@UserKey", u.DBValue(userKey))
            d.AddParameter("@Action", u.DBValue("U"))
            d.AddParameter("@UpdatedByComponent", u.DBValue("jaldelio.billing.GetActivationsFromServer"))
            d.ExecNonQuery("sptInvoiceUpdateLogInsert")

          End If
        End If

      Catch ex As Exception
        LogMessage("EXCEPTION-GetActivationsFromServer - " & ex.Message & " - " & ex.StackTrace)
        appendError("-161")
      End Try

      Return setResponse()

    End Function

    ''' <summary>
    ''' Pulls activations for every company on one server for the batch's billing month, then
    ''' refreshes each company's current user count from the same server. It talks to the server
    ''' directly through HTTPPost with XML requests, rather than through ToolsX.
    ''' </summary>
    Public Function getActivationsForServer(ByVal request As ASObject) As ASObject
      ' Call server to get list of all activations and insert those related to this batch
      Dim oServer As ASObject
      Dim batch As ASObject
      Dim sDate1 As String
      Dim sDate2 As String
      Dim ldate3 As Date
      Dim lBatchKey As Int64
      Dim lServerKey As Int64
      Dim lHostedServer As Int64
      Dim bUseSSL As Boolean
      Dim oAddress, oJson As Object
      Dim oParms, oRet As ASObject
      Dim date3 As Date
      Dim sHTTPPrefix As String, sPort As String = ""

      If Not initRequest(request) Then Return response

      oServer = parms.Item("server")
      batch = parms.Item("batch")

      sDate1 = batch.Item("BillingMonth") & "/" & DateTime.DaysInMonth(batch.Item("BillingYear"), batch.Item("BillingMonth")) & "/" & batch.Item("BillingYear")

      date3 = sDate1
      date3 = date3.AddDays(1)
      date3 = date3.AddMinutes(-1)
      ' Same end-of-month calculation as in GetActivationsFromServer: the last day of the month at
      ' 23:59.
      sDate1 = date3.ToString

      sDate2 = batch.Item("BillingMonth") & "/1/" & batch.Item("BillingYear")
      lBatchKey = batch.Item("BatchKey")
      lServerKey = oServer.Item("ServerKey")
      lHostedServer = oServer.Item("HostedServer")
      bUseSSL = oServer.Item("UseSSL")
      oAddress = oServer.Item("Address")

      'Get list of ALL activations!

      If bUseSSL Then
        sHTTPPrefix = "https://"
      Else
        sHTTPPrefix = "http://"
      End If

      If oServer.Item("Port") <> 80 Then
        sPort = ":" & oServer.Item("Port").ToString
      End If

      oParms = New ASObject
      oParms.Item("Date1") = sDate1
      oParms.Item("Date2") = sDate2

      Dim oXML As New Chilkat.Xml
      Dim Ds As New DataSet
      Dim dvActivations As DataView, drvActivation As DataRowView
      Dim bDateDeactiveExists As Boolean
      Dim RetString As String

      ' The request is a Request element whose Type attribute names the action, with the two dates
      ' as attributes.
      oXML.Tag = "Request"
      oXML.AddAttribute("Type", "GetActivations")
      oXML.AddAttribute("Date1", sDate1)
      oXML.AddAttribute("Date2", sDate2)

      ' HTTPPost returns an empty string on a failed connection or a non-200 status. In that case
      ' both the activation import and the user-count refresh are skipped.
      RetString = HTTPPost(oAddress, oXML.GetXml, oServer.Item("Port"), bUseSSL, "/services/site_admin.aspx")

      If RetString.Length > 0 Then

        ' The reply XML is loaded into a DataSet, and only its first table is used.
        Ds.ReadXml(New IO.StringReader(RetString))

        If Ds.Tables.Count > 0 Then
          dvActivations = Ds.Tables(0).DefaultView
          ' Despite the flag's name, it records whether the reply has a RightLevel column. When
          ' the column is absent, every row is stored with RightLevel 0.
          bDateDeactiveExists = IIf(Ds.Tables(0).Columns.Contains("RightLevel"), True, False)

          For Each drvActivation In dvActivations

            d.RemoveParameters()
            d.AddParameter("@BatchKey", SqlDbType.Int, 16, u.DBValue(lBatchKey))
            ' Unlike GetActivationsFromServer, no HostedKey filter is applied: every row is
            ' inserted, keyed by OwnerCompanyKey, then CompanyKey, then 0.
            d.AddParameter("@HostedKey", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(drvActivation("OwnerCompanyKey"), u.OverrideNull(drvActivation("CompanyKey"), 0))))
            d.AddParameter("@ServerKey", SqlDbType.Int, 16, lServerKey)
            d.AddParameter("@UserName", SqlDbType.VarChar, 100, u.DBValue(drvActivation("FirstName") & " " & drvActivation("LastName")))
            If bDateDeactiveExists Then
              d.AddParameter("@RightLevel", SqlDbType.Int, 16, u.OverrideNull(drvActivation("RightLevel"), 0))
            Else
              d.AddParameter("@RightLevel", SqlDbType.Int, 16, 0)
            End If
            d.AddParameter("@DateActivated", SqlDbType.SmallDateTime, 16, u.DBValue(drvActivation("DateActivated")))
            d.AddParameter("@DateDeactivated", SqlDbType.SmallDateTime, 16, u.DBValue(drvActivation("DateDeactivated")))
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptActivationsInsert")

          Next

        End If

        ' A fresh XML object is built for the second request, so the date attributes from the
        ' first request are not sent with GetUserCount.
        oXML = New Chilkat.Xml
        oXML.Tag = "Request"
        oXML.AddAttribute("Type", "GetUserCount")
        RetString = HTTPPost(oAddress, oXML.GetXml, oServer.Item("Port"), bUseSSL, "/services/site_admin.aspx")

        Ds = New DataSet
        Ds.ReadXml(New IO.StringReader(RetString))

        If Ds.Tables.Count > 0 Then
          dvActivations = Ds.Tables(0).DefaultView

          For Each drvActivation In dvActivations

            d.RemoveParameters()
            ' Both values pass through Val and CLng before being joined into the SQL text, so only
            ' numbers reach the statement. The update matches a company on both HostedKey and the
            ' current ServerKey.
            d.ExecNonQuery(CommandType.Text, "Update tCompany Set CurrentUserCount = " & CLng(Val(u.OverrideNull(drvActivation("UserCount")))) & " Where HostedKey = " & CLng(Val(drvActivation("CompanyKey"))) & " and ServerKey = " & lServerKey, True)

          Next

        End If

      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Posts the XML body as a form field to a page on the given server, along with the ts and sig
    ''' values made by SiteAdminSign. It returns the body text only on status 200, and an empty
    ''' string otherwise.
    ''' </summary>
    Private Function HTTPPost(ByVal Server As String, ByVal Body As String, ByVal Port As Short, ByVal UseSSL As Boolean, Optional ByVal Page As String = "/services/site_admin.aspx") As String
      Dim _http, _http2 As New Chilkat.Http
      Dim req, req2 As New Chilkat.HttpRequest
      Dim resp As Chilkat.HttpResponse
      Dim glob As New Chilkat.Global

      glob.UnlockBundle("CHILKAT_UNLOCK_CODE_PLACEHOLDER")

      ' Must run before the request is built. It moves any path after the host name into Page, so
      ' the request goes to the host with the full path.
      fixSiteAndPage(Server, Page)

      Dim sts As String = ""
      Dim sig As String = ""
      ' sts and sig start empty and are posted as "ts" and "sig" after SiteAdminSign has run over
      ' the body.
      u.SiteAdminSign(Body, sts, sig)
      With req2
        .Path = Page
        .UsePost()
        .AddParam("xml", Body)
        .AddParam("ts", sts)
        .AddParam("sig", sig)
      End With

      ' Connect and read waits are both set to 180 seconds, which is long enough for the
      ' activation lists these calls return.
      _http2.ConnectTimeout = 180
      _http2.ReadTimeout = 180

      ' A server saved with port 80 but marked for SSL is reached on 443, so SSL servers that have
      ' only the default port stored still connect.
      If (UseSSL And Port = 80) Then
        Port = 443
      End If

      resp = _http2.SynchronousRequest(Server, Port, UseSSL, req2)
      If (resp Is Nothing) Then
        Return ""
      Else
        If (resp.StatusCode <> 200) Then
          Return ""
        End If
      End If

      Return resp.BodyStr
    End Function

    ''' <summary>
    ''' Splits a stored server address that carries a path. For example, server "host/app" with page
    ''' "/services/site_admin.aspx" becomes server "host" and page "/app/services/site_admin.aspx".
    ''' An address with no slash, or one that starts with a slash (index 0), is left unchanged.
    ''' </summary>
    Private Sub fixSiteAndPage(ByRef server As String, ByRef page As String)
      'Checks if site address contains a site name, if so fixes other params as needed
      Dim index As Int64, lenPage As Int64

      index = server.IndexOf("/")

      If (index > 0) Then
        page = server.Substring(index) + page
        server = server.Substring(0, index)
      End If
    End Sub

    ''' <summary>
    ''' Runs the cleanup procedure for duplicate activations in the batch. Callers run it after the
    ''' per-server imports.
    ''' </summary>
    Public Function activationsCleanupMultiple(ByVal request As ASObject) As ASObject
      Dim batch As ASObject

      If Not initRequest(request) Then Return response

      batch = parms("batch")

      d.RemoveParameters()
      d.AddParameter("@BatchKey", SqlDbType.Int, 16, batch.Item("BatchKey"))
      d.ExecNonQuery("sptActivationsCleanupMultiple")

      Return setResponse()

    End Function

#Region "Email Invoice"

    ''' <summary>
    ''' Lists the companies to invoice for a batch as "companiesToInvoice".
    ''' </summary>
    Public Function getCompaniesForInvoicing(ByVal request As ASObject) As ASObject
      Dim dt As DataTable
      Dim batch As ASObject

      If Not initRequest(request) Then Return response

      batch = parms("batch")

      d.RemoveParameters()
      d.AddParameter("@BatchKey", batch.Item("BatchKey"))
      dt = d.ExecuteDataTable("sptBatchGetCompanyList")
      addTable(dt, "companiesToInvoice")

      Return setResponse()

    End Function

    ''' <summary>
    ''' Emails one invoice, using the recipient list and message text the user entered in the email
    ''' dialog. It needs bill_invoicing.
    ''' </summary>
    Public Function emailInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject, [overrides] As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")
      [overrides] = parms.Item("emailOverrides")

      LogMessage("Calling SendEmail from emailInvoice for " & invoice("InvoiceNumber"))
      ' The charge error code is left at its default of 0, so the body is picked by paid status,
      ' invoice type and payment type, and the custom message is placed above it.
      SendEmail(invoice, , [overrides]("emailToAddresses"), [overrides]("emailMessage"))

      Return setResponse()
    End Function

    ''' <summary>
    ''' Emails each selected invoice with its default recipients and no custom message. A failure on
    ''' one invoice is handled inside SendEmail and does not stop the loop.
    ''' </summary>
    Public Function emailInvoices(ByVal request As ASObject) As ASObject
      Dim select_invoices() As Object, i As Integer

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      select_invoices = parms.Item("selectedInvoices")

      For i = 0 To select_invoices.Length - 1
        LogMessage("Calling SendEmail from emailInvoices for " & select_invoices(i)("Invoice_Number"))
        SendEmail(select_invoices(i))
      Next

      Return setResponse()
    End Function

    ''' <summary>
    ''' Produces the invoice report file and returns its path under "fileName". The body is compiled
    ''' only when Config is not "Development"; in that build the function returns Nothing.
    ''' </summary>
    Public Function printInvoice(ByVal request As ASObject) As ASObject
      'Call the GALTEVIO Reports to generate the invoice and provide the URL back to the caller

#If Not Config = "Development" Then

      Dim fileName As String
      Dim invoiceKey As Int64
      Dim oReport As GALTEVIO.Reports.Admin.Billing

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      invoiceKey = u.OverrideBlank(parms.Item("InvoiceKey"), 0)

      oReport = New GALTEVIO.Reports.Admin.Billing

      fileName = oReport.printInvoice(invoiceKey)

      ' Keeps only the part after "report_files" plus its separator (12 + 1 = 13 characters) and
      ' switches to forward slashes. For example, "C:\root\report_files\a\inv.pdf" becomes
      ' "a/inv.pdf".
      fileName = fileName.Remove(0, fileName.IndexOf("report_files") + 13)
      fileName = fileName.Replace("\", "/")
      response.Add("fileName", fileName)

      Return setResponse()

#End If

    End Function

    ''' <summary>
    ''' Renders the invoice report, picks a body text from payment state and the charge error code,
    ''' sends the email with the report attached, marks the invoice emailed and notes it in the
    ''' comment. Any exception is caught, recorded as a comment and logged, so callers never see an
    ''' error from here.
    ''' </summary>
    Private Sub SendEmail(ByVal invoice As Object, Optional ByVal ChargeErrorCode As Int64 = 0, Optional ByVal EmailToOverride As String = "", Optional ByVal EmailMessageOverride As String = "")

      Try
        Dim sPath As String

        Dim oReportBilling As New GALTEVIO.Reports.Admin.Billing

        ' The report path is produced first because it becomes the attachment.
        sPath = oReportBilling.printInvoice(invoice.Item("InvoiceKey"))

        ' This check and the two that follow only add a comment to the invoice. Execution carries
        ' on to the sending steps.
        If sPath.Length = 0 Then
          UpdateComment(invoice.Item("InvoiceKey"), "There was an error sending the email (file not found)")
        End If

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", invoice.Item("InvoiceKey"))
        Dim dr As DataRow = d.ExecuteDataRow("sptInvoiceGetSendInfo")

        If Not d.Populated Then
          UpdateComment(invoice.Item("InvoiceKey"), "There was an error sending the email (no info to send)")
        End If

        ' A null contact email counts as an empty one here.
        If Len(u.OverrideNull(dr("ContactEmail"))) = 0 Then
          UpdateComment(invoice.Item("InvoiceKey"), "There was an error sending the email (no to address to send email to)")
        End If

        Dim strCCNum As String
        ' ACH account numbers are used as stored. Card numbers are decrypted before masking.
        If u.OverrideNull(dr("InvoicePaymentType"), "") = "ACH" Then
          strCCNum = u.OverrideNull(dr("ACHAccount"), "")
        Else
          strCCNum = u.OverrideNull(dr("CCNumber"), "")
        End If
        Dim strCCFull As String = ""
        If strCCNum.Length > 0 Then
          If u.OverrideNull(dr("InvoicePaymentType"), "") <> "ACH" Then
            strCCNum = u.Decrypt(strCCNum, True)
          End If

        End If

        ' Masks all but the last four characters. For example, a 10-character number "1234567890"
        ' becomes "******7890". A number of four characters or fewer is shown in full.
        For i = 0 To strCCNum.Length - 1
          If i < strCCNum.Length - 4 Then
            strCCFull = strCCFull & "*"
          Else
            strCCFull = strCCFull & strCCNum.Substring(i, 1)
          End If
        Next

        Dim stringEmailBody As String = ""

        stringEmailBody &= "<font face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:12px;letter-spacing:0.5px"">"

        ' A custom message from the email dialog comes first, followed by a blank line, before the
        ' standard text.
        If EmailMessageOverride.Length > 0 Then
          stringEmailBody &= EmailMessageOverride
          stringEmailBody &= "<br><br>"
        End If

        ' The branches are tested in order, and the first match wins. A paid invoice always gets
        ' the paid wording, even when a charge error code is passed.
        If u.OverrideNull(dr("PaidReference"), "").Length > 0 Then
          stringEmailBody &= "Attached is your paid invoice from Evrebex."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you,"
        ElseIf ChargeErrorCode = 12 Then
          ' Code 12 is the decline code BillCreditCard passes. The other decline codes it passes
          ' (13, 23, 24) have no branch of their own and fall through to the branches below.
          stringEmailBody &= "Attached is your recent invoice from Evrebex. The credit card on file in the name of " & dr("CCName") & ", with the last four digits of " & strCCFull & ", has been declined."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please complete the payment form below with an updated payment method and email it back to <a href=""mailto:accounting@evrebex.example"" target=""_blank"">accounting@evrebex.example</a>."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "<a href=""https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf"" target=""_blank"">https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf</a>"
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you very much for your prompt attention to this matter."
        ElseIf ChargeErrorCode = 500 Then
          ' 500 is the value BillCreditCard passes for a card that fails validation.
          stringEmailBody &= "Attached is your recent invoice from Evrebex. The credit card on file in the name of " & dr("CCName") & ", with the last four digits of " & strCCFull & ", is invalid."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please complete the payment form below with an updated payment method and email it back to <a href=""mailto:accounting@evrebex.example"" target=""_blank"">accounting@evrebex.example</a>."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "<a href=""https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf"" target=""_blank"">https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf</a>"
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you very much for your prompt attention to this matter."
        ElseIf dr("InvoiceType") = "4" Then
          ' InvoiceType is compared to the string "4", and invoices of that type get a request to
          ' confirm the payment method.
          stringEmailBody &= "Attached is your invoice from Evrebex."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "We accept Checks, EFTs, and ACH direct debit payments for customizations."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Can you please confirm the payment method that you will use for this invoice?"
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you,"
        ElseIf u.OverrideNull(dr("InvoicePaymentType"), "") = "ACH" Or u.OverrideNull(dr("InvoicePaymentType"), "") = "VISA" Or u.OverrideNull(dr("InvoicePaymentType"), "") = "MC" Or u.OverrideNull(dr("InvoicePaymentType"), "") = "AMEX" Then
          ' For automatic-payment types, the due date comes from InvoiceDate and is shown in the
          ' current culture's date format together with the masked account.
          stringEmailBody &= "Attached is your invoice from Evrebex. This invoice is set to be charged to the account on file ending in " & strCCFull & " on the due date of " & CStr(CDate(u.OverrideNull(dr("InvoiceDate"), ""))) & ". If the due date is on a weekend or holiday, it will be charged on the previous business day."

          stringEmailBody &= "<br><br>"
          stringEmailBody &= "If you need to make a change to the payment method for this invoice, please reply to this email or give us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you,"
        ElseIf dr("Emailed") Then
          ' Reached only when no earlier branch matched and the invoice was already marked as
          ' emailed.
          stringEmailBody &= "Attached is your invoice from Evrebex. This is a duplicate copy of an invoice that was previously sent out. Please remit payment at your earliest convenience."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you,"
        Else
          stringEmailBody &= "Attached is your invoice from Evrebex. Please remit payment at your earliest convenience."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below."
          stringEmailBody &= "<br><br>"
          stringEmailBody &= "Thank you,"
        End If

        stringEmailBody &= "</span></font><br><br><br>"

        Dim stringEmailSignature As String = ""

        stringEmailSignature &= "<p><div><font color=""#00aeef"" face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:14px;letter-spacing:0.5px""><b>Evrebex Admin Team</b></span></font>"
        stringEmailSignature &= "<br>"
        stringEmailSignature &= "<a href=""mailto:billing@evrebex.example"" style=""color:rgb(129,130,134);font-family:&quot;Helvetica Neue&quot;,Helvetica,Arial,sans-serif;font-size:14px;letter-spacing:0.5px;text-decoration-line:none"" target=""_blank"">billing@evrebex.example</a></div></p>"
        stringEmailSignature &= "<font face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:12px;letter-spacing:0.5px"">"
        stringEmailSignature &= "<p><div>100 Example Ave.</div>"
        stringEmailSignature &= "<div>Springfield, ST 00000</div>"
        stringEmailSignature &= "<div>d:" & ChrW(160) & ChrW(160) & "555.010.0199 x6</div></p>"
        stringEmailSignature &= "<p><div>Join our exclusive <a href=""https://support.evrebex.example/hc/en-us/community/topics"" target=""_blank"">Evrebex User Community</a></div>"
        stringEmailSignature &= "<div><span style=""font-size:10px;letter-spacing:0.5px"">The Evrebex name and logo are exclusive trademarks of Example Software, Inc. and are registered in the USPTO.</br></span></div></p>"

        stringEmailSignature &= "</span></font>"

        ' Both branches add recipients from the override list when it is set, and otherwise from
        ' the contact email. Both split the list on commas and send one message to everyone
        ' together (SendIndividual False).
        Dim mail As New SMTP(0)
        With mail
          ' In development mode, the subject is prefixed with TEST and the real contact address,
          ' and no bcc is added. Recipients are still taken from the same lists.
          If u.GetAppSetting("DevelopmentMode").ToLower = "true" Then
            Dim arTo As Array
            If EmailToOverride.Length > 0 Then
              arTo = EmailToOverride.Split(",")
            Else
              arTo = u.OverrideNull(dr("ContactEmail")).Split(",")
            End If
            For Each item In arTo
              .AddTo(item)
            Next

            .Subject = "TEST--" & u.OverrideNull(dr("ContactEmail"), "NO EMAIL") & "--Evrebex Invoice " & dr("InvoiceNumber") & " - " & u.OverrideNull(dr("CompanyName"))
            .From = "billing@evrebex.example"

            'assemble the full HTML body for this email.
            .SetHTMLBody(stringEmailBody & stringEmailSignature)
            .AddAttachment(sPath)
            .SendIndividual = False
            .SendMail()
          Else

            Dim arTo As Array
            If EmailToOverride.Length > 0 Then
              arTo = EmailToOverride.Split(",")
            Else
              arTo = u.OverrideNull(dr("ContactEmail")).Split(",")
            End If
            For Each item In arTo
              .AddTo(item)
            Next

            'bcc accounting on all emails sent out on the customer's behalf
            .AddBcc("bills@evrebex.example", "")


            ' The production branch adds the accounting bcc before setting the subject.
            .Subject = "Evrebex Invoice " & dr("InvoiceNumber") & " - " & u.OverrideNull(dr("CompanyName"))
            .From = "billing@evrebex.example"

            'assemble the full HTML body for this email.
            .SetHTMLBody(stringEmailBody & stringEmailSignature)
            .AddAttachment(sPath)
            .SendIndividual = False
            .SendMail()
          End If
        End With

        ' RemoveParameters is not called first, so this call carries whatever parameters are still
        ' on d from the steps above, such as the @InvoiceKey added for the send-info lookup.
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - SendEmail - sptInvoiceMarkEmailed")
        d.ExecNonQuery("sptInvoiceMarkEmailed")

        ' Records who the invoice went to: the override list if one was given, and otherwise the
        ' contact email.
        UpdateComment(invoice.Item("InvoiceKey"), "Emailed to " & u.OverrideBlank(EmailToOverride, dr("ContactEmail")))

      Catch ex As Exception
        ' Any failure, including a missing send-info row, ends up here as a generic comment, so
        ' the invoice keeps a trace of the failed attempt.
        UpdateComment(invoice.Item("InvoiceKey"), "There was an unexpected error sending the email")
        LogMessage("There was an unexpected error sending the email - " + ex.Message.ToString)

      End Try

    End Sub

    ''' <summary>
    ''' Prepends a timestamped note to the invoice Comment and adds Declined to DeclinedCount (a
    ''' null count counts as 0). Example: an existing comment "Paid" and the note "Emailed to a"
    ''' give "&lt;now&gt; Emailed to a Paid".
    ''' </summary>
    Private Sub UpdateComment(ByVal lInvoiceKey As Int64, ByVal sComment As String, Optional ByVal Declined As Short = 0)
      Dim sqlComment As String

      d.RemoveParameters()

      Dim drCurrent As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tInvoice Where InvoiceKey = " & lInvoiceKey)

      If Not IsDBNull(drCurrent.Item("Comment")) Then
        ' Both the new note and the existing comment have their single quotes doubled, because the
        ' whole text is written back inside a SQL string literal.
        sComment = Now() & " " & Replace(sComment, "'", "''") & " " & Replace(CStr(drCurrent.Item("Comment")), "'", "''")

      Else
        sComment = Now() & " " & Replace(sComment, "'", "''")

      End If

      ' Passing Declined 1 raises the count by one. The default of 0 leaves it unchanged.
      d.ExecNonQuery(CommandType.Text, "Update tInvoice Set Comment = '" & sComment & "', DeclinedCount = ISNULL(DeclinedCount, 0) + " & Declined & " where InvoiceKey = " & lInvoiceKey, True)

    End Sub

#End Region
    ''' <summary>
    ''' Charges cards for one invoice, or for every invoice in the "invoices" list when that list is
    ''' sent. It needs bill_invoicing. Each invoice is checked and charged on its own, so one
    ''' failure does not stop the rest.
    ''' </summary>
    Public Function billCC(ByVal request As ASObject) As ASObject
      Dim invoiceOrBatchToBill As ASObject
      Dim invoice As ASObject

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")

      'if user clicks Bill CC individually it fires for a single invoice
      'if user clicks Process All on a batch, it fire for the whole batch ("invoices")

      If u.OverrideBlank(parms.Item("invoices"), "") <> "" Then
        Dim invoices = parms.Item("invoices")
        Dim i As Integer

        ' Each list entry goes to BillCreditCard in turn. Errors build up in the response rather
        ' than ending the loop.
        If invoices.Length > 0 Then
          For Each invoiceOrBatchToBill In invoices
            invoice = invoiceOrBatchToBill
            BillCreditCard(invoice)
          Next
        End If

      Else
        BillCreditCard(invoice)

      End If

      Return setResponse()

    End Function

    ''' <summary>
    ''' Reloads the invoice's send info and checks, in order: card type, invoice type, card number,
    ''' unpaid status and billing address. It then charges the total, or in development mode records
    ''' a test payment without charging. On success it runs the paid email and
    ''' PostPaymentProcessing. On a decline or error it records the result on the invoice.
    ''' </summary>
    Private Sub BillCreditCard(ByVal invoice As ASObject)
      Dim lx As New ChargeMgr

      Dim accountNumber As String

      With invoice

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", .Item("InvoiceKey"))
        Dim dr As DataRow = d.ExecuteDataRow("sptInvoiceGetSendInfo")

        Dim type As String = u.OverrideNull(dr("InvoicePaymentType"))

        ' Only AMEX, MC and VISA, in any letter case, can be charged. Any other type, ACH
        ' included, stops with "-170".
        If type.ToLower <> "amex" And type.ToLower <> "mc" And type.ToLower <> "visa" Then
          appendError("-170")
          Exit Sub
        End If

        ' Invoices of type 4 are charged only when the caller marks them as individual invoices. A
        ' batch run (Process All) skips them with "-177".
        If u.OverrideNull(dr("InvoiceType")) = 4 And invoice.Item("IsIndividualInvoice") = False Then
          appendError("-177")
          Exit Sub
        End If

        If u.OverrideNull(dr("CCNumber")).Length = 0 Then
          appendError("-171")
          Exit Sub
        End If

        ' An invoice that already has a paid reference is never charged twice; it stops with
        ' "-172".
        If u.OverrideNull(dr("PaidReference")).Length > 0 Then
          appendError("-172")
          Exit Sub
        End If

        ' A missing street, ZIP or CVV stops the charge. It also records a comment about the
        ' higher rate, without counting a decline.
        If u.OverrideNull(dr("CCStreet")).Length = 0 Or u.OverrideNull(dr("CCZIP")).Length = 0 Or u.OverrideNull(dr("CCCCV")).Length = 0 Then
          UpdateComment(.Item("InvoiceKey"), "The Street, Zip, or CCV is missing from the Credit Card information.  2% will be 4%", 0)
          appendError("-175")
          Exit Sub
        End If

        ' Only a positive InvoiceAmount is charged. A negative amount is flagged for review below,
        ' and a zero amount does nothing.
        If dr.Item("InvoiceAmount") > 0 Then
          lx.Address = (u.OverrideNull(dr.Item("CCStreet")))
          lx.PostalCode = u.OverrideNull(dr.Item("CCZIP"))
          lx.Comment = Left(dr.Item("CompanyName"), 128).Replace("&", "and")
          lx.CCLoginID = "VeriSign|PARTNER_PLACEHOLDER|LOGIN_PLACEHOLDER"
          lx.CCNumber = u.Decrypt(dr.Item("CCNumber"), True)
          lx.CVV = u.OverrideNull(dr.Item("CCCCV"))
          ' CCExpDate is read as MMYY text. For example, "0927" gives ExpMonth "09" and ExpYear
          ' "27".
          lx.ExpMonth = dr.Item("CCExpDate").ToString.Substring(0, 2)
          lx.ExpYear = dr.Item("CCExpDate").ToString.Substring(2)
          ' The charge uses InvoiceTotalWithTax rounded to cents. A null total falls back to 0.00.
          lx.Amount = Math.Round(u.OverrideNull(dr.Item("InvoiceTotalWithTax"), 0.00, 2), 2)
          lx.CardHolderName = dr.Item("CCName")
          lx.InvoiceNumber = dr.Item("InvoiceNumber")

          If u.GetAppSetting("CreditCardTestMode").ToLower = "true" Then
            lx.TestMode = True 'for testing!!!!!
          End If

          ' In development mode, no charge is sent. The invoice is marked paid with a TEST
          ' reference, and the same email and post-payment steps as a real success are run.
          If u.GetAppSetting("DevelopmentMode").ToLower = "true" Then  'TESTING!!!!!
            Dim devMode As Boolean = True
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey")))
            ' The reference ends with "/...." and the last five characters of the decrypted card
            ' number. For example, a number ending "34444" gives
            ' "TEST_TRANSACTIONID_<timestamp>/....34444".
            d.AddParameter("@PaidReference", "TEST_TRANSACTIONID_" & Now.Month & Now.Day & Now.Year & Now.Hour & Now.Minute _
                             & Now.Second & "/...." & u.Decrypt(dr.Item("CCNumber"), True).ToString.Substring(Len(u.Decrypt(dr.Item("CCNumber"), True)) - 5))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid")
            d.ExecNonQuery("sptInvoiceUpdatePaid")

            ' The paid email depends on SendPaidInvoice in the send-info row. A null value counts
            ' as 0, which means no email, only a comment.
            If u.OverrideNull(dr("SendPaidInvoice"), 0) = 0 Then
              LogMessage("Not emailing paid invoice (1) for " & invoice.Item("InvoiceNumber"))
              UpdateComment(invoice.Item("InvoiceKey"), "Not emailing paid invoice")
            Else
              LogMessage("Calling SendEmail from BillCreditCard(Dev1) for " & invoice.Item("InvoiceNumber"))
              SendEmail(invoice)
            End If

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
            Dim oldInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

            ' The invoice is read back after the paid update, and the fresh row is passed as the
            ' first argument. sendPaidEmail keeps its default of False, so PostPaymentProcessing
            ' does not send a second paid email.
            PostPaymentProcessing(oldInvoice, invoice)

          Else

            If lx.ProcessCharge() Then

              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey")))
              ' A real success stores the processor's TransactionID, "/....", and the last five
              ' characters of the decrypted number as the paid reference.
              d.AddParameter("@PaidReference", lx.TransactionID & "/...." & u.Decrypt(dr.Item("CCNumber"), True).ToString.Substring(Len(u.Decrypt(dr.Item("CCNumber"), True)) - 5))
              d.AddParameter("@UserKey", userKey)
              d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid")
              d.ExecNonQuery("sptInvoiceUpdatePaid")

              If u.OverrideNull(dr("SendPaidInvoice"), 0) = 0 Then
                LogMessage("Not emailing paid invoice (2) for " & invoice.Item("InvoiceNumber"))
                UpdateComment(invoice.Item("InvoiceKey"), "Not emailing paid invoice")
              Else
                LogMessage("Calling SendEmail from BillCreditCard(Prod1) for " & invoice.Item("InvoiceNumber"))
                SendEmail(invoice)
              End If

              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
              Dim oldInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

              PostPaymentProcessing(oldInvoice, invoice)

            ElseIf lx.ResponseCode = 23 Or lx.ResponseCode = 24 Or lx.ResponseCode = 12 Or lx.ResponseCode = 13 Then
              ' Decline codes 23, 24, 12 and 13 record the processor's message and set
              ' DeclinedCount to exactly 1, rather than adding to it. The customer is then emailed
              ' with the code.
              UpdateComment(invoice.Item("InvoiceKey"), lx.ErrorHTML, 0)
              d.ExecNonQuery(CommandType.Text, "Update tInvoice Set DeclinedCount = 1 where InvoiceKey = " & CLng(invoice.Item("InvoiceKey")), True)
              LogMessage("Calling SendEmail from BillCreditCard(Prod1) for " & invoice.Item("InvoiceNumber") & " with response code " & lx.ResponseCode)
              SendEmail(invoice, lx.ResponseCode)
            ElseIf lx.ValidationError Then
              ' A validation failure adds one to DeclinedCount, emails the customer the
              ' invalid-card text (code 500), and returns the processor message as a row error.
              UpdateComment(invoice.Item("InvoiceKey"), lx.ErrorHTML, 1)
              SendEmail(invoice, 500)
              appendError("There was an error processing the charge: " & lx.ErrorHTML, "row", "", "")
            Else
              ' Any other failure adds one to DeclinedCount and returns the processor message, but
              ' sends no email.
              UpdateComment(invoice.Item("InvoiceKey"), lx.ErrorHTML, 1)
              appendError("There was an error processing the charge: " & lx.ErrorHTML, "row", "", "")
            End If
          End If
        ElseIf dr.Item("InvoiceAmount") < 0 Then
          ' A negative invoice amount is never charged. It is marked for review with "-176".
          UpdateComment(invoice.Item("InvoiceKey"), "Review - The invoice amount is less than 0", 0)
          appendError("-176")
        End If
      End With

    End Sub

    ''' <summary>
    ''' Runs the follow-up work that applies once a payment appears on an invoice: an optional paid
    ''' email, issues for invoice-linked tasks, holds, new-user purchases and AMEX payments, and
    ''' prepay records. Every step is skipped unless HasPaymentBeenAdded sees the payment as new.
    ''' Any exception is logged and turned into "-173", and the end-of-processing log lines still
    ''' run.
    ''' </summary>
    Private Sub PostPaymentProcessing(ByVal updatedInvoice As ASObject, Optional ByVal originalInvoice As ASObject = Nothing, Optional ByVal sendPaidEmail As Boolean = False)
      ' The "company-invoice: " prefix added to each log line, so entries for different invoices
      ' can be told apart in the shared log.
      Dim kc = updatedInvoice.Item("CompanyKey") & "-" & updatedInvoice.Item("InvoiceKey") & ": "

      Try
        LogMessage("**** Start PostPaymentProcessing ****")
        LogMessage("CompanyKey - InvoiceKey: " & kc)

        If HasPaymentBeenAdded(updatedInvoice, originalInvoice) Then
          LogMessage(kc & "Payment Has Been Added")

          ' The email is sent only when the invoice allows paid emails, its amount is positive and
          ' the caller asked for it. Otherwise the invoice gets a "Not emailing" comment, which is
          ' what happens on the BillCreditCard and ACH paths.
          If u.OverrideNull(updatedInvoice.Item("SendPaidInvoice"), 0) = 1 And u.OverrideNull(updatedInvoice.Item("InvoiceAmount"), 0) > 0 And sendPaidEmail Then
            LogMessage("Calling SendEmail from PostPaymentProcessing for " & updatedInvoice.Item("InvoiceNumber"))
            SendEmail(updatedInvoice)
          Else
            LogMessage("Not emailing paid invoice (3) for " & updatedInvoice.Item("InvoiceNumber"))
            UpdateComment(updatedInvoice.Item("InvoiceKey"), "Not emailing paid invoice")
          End If

          ' An invoice linked to an invoice issue raises an issue whose subject, description and
          ' owner come from that link.
          If updatedInvoice.Item("InvoiceIssuesKey") > 0 Then
            LogMessage(kc & "Invoice Issue Key = " & updatedInvoice.Item("InvoiceIssuesKey"))

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
            d.AddParameter("@CustomerContactKey", DBNull.Value)
            d.AddParameter("@Subject", updatedInvoice.Item("InvoiceIssuesDescription"))
            d.AddParameter("@Description", updatedInvoice.Item("InvoiceIssuesInstructions"))
            ' These type, stage, owner and priority keys are the same fixed values used by the
            ' other issues this method creates.
            d.AddParameter("@IssueTypeKey", 9)
            d.AddParameter("@CurrentStageKey", 78)
            d.AddParameter("@CurrentOwnerKey", updatedInvoice.Item("InvoiceIssuesAssignedUser"))
            d.AddParameter("@Priority", 2)
            d.AddParameter("@IssueFolderKey", DBNull.Value)
            d.AddParameter("@ReleaseKey", DBNull.Value)
            d.AddParameter("@ReleaseNote", DBNull.Value)
            d.AddParameter("@RequestedByKey", DBNull.Value)
            d.AddIdentity()
            d.ExecNonQuery("sptIssueInsertFromMonitor")

            LogMessage(kc & "Issue added for Invoice Issue")

          End If

          LogMessage(kc & "Check 1")

          'Issue 1389 put on hold when paid
          If u.OverrideNull(updatedInvoice.Item("OnHold"), 0) > 0 And u.OverrideNull(updatedInvoice.Item("DataPlanOnly"), 0) = 0 Then
            ' A paid invoice for a company on hold, that is not on a data plan only, raises an
            ' issue asking staff to review the hold.
            LogMessage(kc & "On Hold")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
            d.AddParameter("@CustomerContactKey", DBNull.Value)
            d.AddParameter("@Subject", "Payment made. Remove hold.")

            ' The description changes with the count of other open invoices. For example, 2 gives
            ' "still have 2 invoices outstanding".
            If u.OverrideNull(updatedInvoice.Item("OtherOpenInvoices"), 0) > 0 Then
              d.AddParameter("@Description", "A payment for this customer has been made, but they still have " + u.OverrideNull(updatedInvoice.Item("OtherOpenInvoices"), 0).ToString + " invoices outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.")
            Else
              d.AddParameter("@Description", "A payment for this customer has been made, and no other invoices are outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If removing the hold, please make sure to remove the hold on the test account as well, if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.")
            End If

            d.AddParameter("@IssueTypeKey", 9)
            d.AddParameter("@CurrentStageKey", 78)
            d.AddParameter("@CurrentOwnerKey", 3)
            d.AddParameter("@Priority", 2)
            d.AddParameter("@IssueFolderKey", DBNull.Value)
            d.AddParameter("@ReleaseKey", DBNull.Value)
            d.AddParameter("@ReleaseNote", DBNull.Value)
            d.AddParameter("@RequestedByKey", DBNull.Value)
            d.AddIdentity()
            d.ExecNonQuery("sptIssueInsertFromMonitor")

            LogMessage(kc & "Issue added for On Hold")

          End If
          LogMessage(kc & "Check 2")

          ' For invoices covering new users, the company record is updated through
          ' spNewPurchasesUpdatePayment.
          If u.OverrideNull(updatedInvoice.Item("InvoiceIsForNewUsers"), 0) > 0 Then
            LogMessage(kc & "New Users")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
            d.AddParameter("@InvoiceKey", updatedInvoice.Item("InvoiceKey"))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - PostPaymentProcessing - spNewPurchasesUpdatePayment")
            d.ExecNonQuery("spNewPurchasesUpdatePayment")

            ' Only a return value of 1 counts as success. Any other value raises a manual-update
            ' issue for staff instead.
            If d.ReturnValue = 1 Then
              LogMessage(kc & "spNewPurchasesUpdatePayment successful")

            Else
              LogMessage(kc & "Manual Company Record Update")
              d.RemoveParameters()
              d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
              d.AddParameter("@CustomerContactKey", DBNull.Value)
              d.AddParameter("@Subject", "Additional Users Update")
              d.AddParameter("@Description", "A payment for additional users has been made by this customer.  Please update the company record.")
              d.AddParameter("@IssueTypeKey", 9)
              d.AddParameter("@CurrentStageKey", 78)
              d.AddParameter("@CurrentOwnerKey", 3)
              d.AddParameter("@Priority", 2)
              d.AddParameter("@IssueFolderKey", DBNull.Value)
              d.AddParameter("@ReleaseKey", DBNull.Value)
              d.AddParameter("@ReleaseNote", DBNull.Value)
              d.AddParameter("@RequestedByKey", DBNull.Value)
              d.AddIdentity()
              d.ExecNonQuery("sptIssueInsertFromMonitor")

              LogMessage(kc & "Issue added for Manual Company Record Update")

            End If
          End If
          LogMessage(kc & "Check 3")

          ' Prepay invoices turn their held prepay period into an active one. The period is kept
          ' as it is when payment is on time, or shifted when payment is late.
          If u.OverrideNull(updatedInvoice.Item("PrepayInvoice"), 0) > 0 Then
            LogMessage(kc & "Prepay Invoice")

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", updatedInvoice.Item("InvoiceKey"))
            Dim dr As DataRow = d.ExecuteDataRow("sptPrepayHoldGet")

            ' No hold row for the invoice means there is nothing to convert, and this step is
            ' skipped.
            If dr IsNot Nothing Then
              ' On time means paid on or before StartDate, or later in the same month number.
              ' Example: StartDate 3/1, paid 3/20 is on time and the procedure keeps the held
              ' dates (null start and end passed); paid 4/2 is late.
              If CDate(updatedInvoice.Item("DatePaid")) <= CDate(dr("StartDate")) Or (CDate(updatedInvoice.Item("DatePaid")) > CDate(dr("StartDate")) And DatePart(DateInterval.Month, updatedInvoice.Item("DatePaid")) = DatePart(DateInterval.Month, dr("StartDate"))) Then
                LogMessage(kc & "Prepay added from hold(2)")
                LogMessage(kc & "Prepay On Time")
                LogMessage(kc & "Date Paid = " & updatedInvoice.Item("DatePaid"))
                LogMessage(kc & "Start Date = " & dr("StartDate"))
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", updatedInvoice.Item("InvoiceKey"))
                d.AddParameter("@CompanyKey", DBNull.Value)
                d.AddParameter("@StartDate", DBNull.Value)
                d.AddParameter("@EndDate", DBNull.Value)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 1 - sptPrepayInsertFromHold")
                d.ExecNonQuery("sptPrepayInsertFromHold")
                LogMessage(kc & "Prepay added from hold(1)")

              ElseIf CDate(updatedInvoice.Item("DatePaid")) > CDate(dr("StartDate")) And Not (DatePart(DateInterval.Month, updatedInvoice.Item("DatePaid")) = DatePart(DateInterval.Month, dr("StartDate"))) Then
                ' Late payment shifts the period to start on the first day of the month paid,
                ' while keeping the original number of months.
                LogMessage(kc & "Prepay Late")

                LogMessage(kc & "Date Paid = " & updatedInvoice.Item("DatePaid"))
                LogMessage(kc & "Start Date = " & dr("StartDate"))

                Dim datePaid As Date = updatedInvoice.Item("DatePaid")
                Dim endDate As Date = dr("EndDate")
                Dim qtrs As Int64

                'This works and handles day of month greater than days in new month
                qtrs = DateDiff(DateInterval.Month, dr("StartDate"), endDate.AddDays(1))

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", updatedInvoice.Item("InvoiceKey"))
                d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
                d.AddParameter("@StartDate", datePaid.AddDays(-(datePaid.Day - 1)))
                ' The month count is the month difference between StartDate and the day after
                ' EndDate. For example, 1/1 to 3/31 gives 1/1 to 4/1, which is 3 months. Paid on
                ' 5/17, the new period starts on 5/1 (17 - 1 = 16 days back) and ends on 5/1 + 3
                ' months - 1 day, which is 7/31.
                d.AddParameter("@EndDate", datePaid.AddDays(-(datePaid.Day - 1)).AddMonths(qtrs).AddDays(-1))
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 2 - sptPrepayInsertFromHold")
                d.ExecNonQuery("sptPrepayInsertFromHold")
              End If
            End If

          End If

          LogMessage(kc & "Check 4")

          'issues 114 remove 3%
          If u.OverrideNull(updatedInvoice.Item("PaymentType"), "") = "AMEX" Then
            ' AMEX payments raise an issue to remove the card surcharge from the account.
            LogMessage(kc & "AMEX payment")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", updatedInvoice.Item("CompanyKey"))
            d.AddParameter("@CustomerContactKey", DBNull.Value)
            d.AddParameter("@Subject", "AMEX Invoice Paid")
            d.AddParameter("@Description", "Remove 3%")
            d.AddParameter("@IssueTypeKey", 9)
            d.AddParameter("@CurrentStageKey", 78)
            d.AddParameter("@CurrentOwnerKey", 3)
            d.AddParameter("@Priority", 2)
            d.AddParameter("@IssueFolderKey", DBNull.Value)
            d.AddParameter("@ReleaseKey", DBNull.Value)
            d.AddParameter("@ReleaseNote", DBNull.Value)
            d.AddParameter("@RequestedByKey", DBNull.Value)
            d.AddIdentity()
            d.ExecNonQuery("sptIssueInsertFromMonitor")

            LogMessage(kc & "Issue added for AMEX payment")

          End If

        Else
          LogMessage(kc & "A payment WAS NOT added.")
        End If

      Catch ex As Exception
        ' Only the exception message is logged. The steps before the failure stay done, because
        ' nothing here rolls them back.
        LogMessage(kc & "***Error in PostPaymentProcessing-->" & ex.Message)
        appendError("-173")

      End Try

      ' These end lines run whether the payment was new or not, and even after an exception, so
      ' each run's log block is closed off.
      LogMessage("CompanyKey - InvoiceKey: " & kc)
      LogMessage(kc & "**** End PostPaymentProcessing ****")

    End Sub

    ''' <summary>
    ''' Returns True only when the original invoice had neither a paid reference nor a paid date
    ''' (after trimming) and the updated invoice has a paid reference. For example, original blank
    ''' and blank, updated "ACH Paid", gives True; original already referenced gives False.
    ''' </summary>
    Private Function HasPaymentBeenAdded(ByVal updatedInvoice As ASObject, ByVal originalInvoice As ASObject) As Boolean
      Dim orgRef As String = u.OverrideNull(originalInvoice.Item("PaidReference"), "")
      Dim orgDate As String = u.OverrideNull(originalInvoice.Item("DatePaid"), "")
      Dim newRef As String = u.OverrideNull(updatedInvoice.Item("PaidReference"), "")
      Dim newDate As String = u.OverrideNull(updatedInvoice.Item("DatePaid"), "")

      If orgRef.Trim.Length <= 0 And orgDate.Trim.Length <= 0 And newRef.Trim.Length > 0 And newRef.Trim.Length > 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Marks a list of invoices as paid by ACH on the given reconciliation date. After each update
    ''' it recalculates the invoice, runs the post-payment steps and sends the paid email. It needs
    ''' bill_invoicing. Nothing happens unless invoiceKeys is non-blank, and the invoices processed
    ''' are those in the "invoices" list.
    ''' </summary>
    Public Function UpdateACHPaidDate(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject, invoiceKeys As String, recDate As String

      If Not initRequest(request) Then Return response
      LogMessage("***Starting UpdateACHPaidDate***")
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")
      invoiceKeys = u.OverrideBlank(parms.Item("invoiceKeys"))
      recDate = u.OverrideBlank(parms.Item("ReconciliationDate"))

      Dim oldInvoice As ASObject = Nothing

      If u.OverrideBlank(parms.Item("invoiceKeys"), "") <> "" Then
        Dim invoices = parms.Item("invoices")
        Dim i As Integer

        If invoices.Length > 0 Then
          For Each invoice In invoices

            'Issue 1735 date paid must already be set
            If invoice.Item("InvoiceKey") > 0 Then
              ' The row is read before the update, so PostPaymentProcessing can compare the states
              ' before and after payment.
              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
              oldInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))
            End If

            ' Only invoices with no DatePaid are updated. The date is written with its quotes
            ' doubled, and the key passes through Val and CLng, so only a number reaches the SQL
            ' text.
            d.ExecNonQuery(CommandType.Text, "Update tInvoice Set PaymentType = 'ACH', PaidReference = 'ACH Paid', DatePaid = '" & Replace(recDate, "'", "''") & "' Where InvoiceKey = " & CLng(Val(invoice.Item("InvoiceKey"))) & " AND DatePaid IS NULL", True)

            'To Deal with credits
            If d.ReturnValue = 0 Then 'Nothing Updated
              ' Recalculate the invoice, reload it, and then run the payment follow-up on the
              ' fresh row.
              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey")))
              d.AddParameter("@UserKey", userKey)
              d.AddParameter("@UpdatedByComponent", "jaldelio.billing.views - UpdateACHPaidDate")
              d.ExecNonQuery("sptInvoiceRecalc")
              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", u.DBValue(invoice.Item("InvoiceKey"), 0))
              invoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))


              ' The invoice is the first argument and the snapshot the second, so
              ' HasPaymentBeenAdded compares the fresh row against the state before the update.
              PostPaymentProcessing(invoice, oldInvoice)

              LogMessage("Calling SendEmail from UpdateACHPaidDate for " & invoice.Item("InvoiceNumber"))
              ' Sent only when SendPaidInvoice is 1. PostPaymentProcessing was called without
              ' sendPaidEmail, so this is the only paid email on this path.
              If u.OverrideNull(invoice.Item("SendPaidInvoice"), 0) = 1 Then SendEmail(invoice)
              ' The snapshot is cleared so it cannot carry over to the next invoice in the loop.
              oldInvoice = Nothing

            Else
              ' Any other return value is logged and reported as "-174" for this invoice. The loop
              ' then moves on to the next invoice.
              LogMessage("***UpdateACHPaidDate Error***")
              LogMessage("Return value=" & d.ReturnValue)
              appendError("-174")

            End If
          Next
        End If
      End If

      Return setResponse()


    End Function

    ''' <summary>
    ''' Sets the reconciliation date on a comma-separated list of invoice keys. Only invoices that
    ''' are already paid are changed. It needs bill_invoicing.
    ''' </summary>
    Public Function UpdateRecDate(ByVal request As ASObject) As ASObject
      Dim invoiceKeys As String, recDate As String

      If Not initRequest(request) Then Return response
      If Not hasRight("bill_invoicing", True) Then Return setResponseAccessDenied()

      invoiceKeys = u.OverrideBlank(parms.Item("invoiceKeys"))
      recDate = u.OverrideBlank(parms.Item("ReconciliationDate"))

      If u.OverrideBlank(parms.Item("invoiceKeys"), "") <> "" Then
        Dim safeKeys As New List(Of String)
        ' Each key is trimmed and kept only if it parses as a Long. For example, "12, 7,abc" keeps
        ' "12" and "7". If no key survives, no update is run.
        For Each key As String In invoiceKeys.Split(","c)
          Dim keyValue As Long
          If Long.TryParse(key.Trim, keyValue) Then safeKeys.Add(keyValue.ToString)
        Next

        If safeKeys.Count > 0 Then
          ' Applied only to rows with DatePaid set, so unpaid invoices in the list keep their
          ' reconciliation date.
          d.ExecNonQuery(CommandType.Text, "Update tInvoice Set ReconciliationDate = '" & Replace(recDate, "'", "''") & "' Where InvoiceKey in (" & String.Join(",", safeKeys) & ") AND DatePaid IS NOT NULL", True)
        End If
      End If

      Return setResponse()

    End Function

#Region "Sales Tax"

    ''' <summary>
    ''' Creates a sales tax transaction with the external tax service for one invoice, then stores
    ''' the returned tax total and transaction id. It needs bill_invoicingedit.
    ''' </summary>
    Public Function calculateTax(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject
      Dim zeroAmountOverride As Boolean

      If Not initRequest(request) Then Return response
      If Not loaded("loaded") Then packageSetup(data)
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")
      ' Lets the client request tax on a zero-amount invoice. A missing flag means False.
      zeroAmountOverride = CBool(u.OverrideNull(parms.Item("zeroAmountOverride"), False))
      d.RemoveParameters()
      ' The key may arrive as InvoiceKey or invoiceKey. When both are missing, an empty string is
      ' sent.
      d.AddParameter("@InvoiceKey", u.OverrideNull(invoice.Item("InvoiceKey"), u.OverrideNull(invoice.Item("invoiceKey"), "")))

      data.Item("invoiceHeader") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

      ' Tax is calculated only for US invoices with a positive amount, or with the zero-amount
      ' override, that are not fully paid. "Not fully paid" means DatePaid or PaidReference comes
      ' back as the blank default.
      If (data.Item("invoiceHeader")("InvoiceAmount") > 0 Or zeroAmountOverride) And data.Item("invoiceHeader")("Country") = "US" And (u.OverrideNull(data.Item("invoiceHeader")("DatePaid"), "") <= "" Or u.OverrideNull(data.Item("invoiceHeader")("PaidReference"), "") <= "") Then

        'Get all lines associated with the invoice. N.B. invoiced, purchase, historical service transactions...leaving out support etc as caller
        '         determines that in the call of the populateInvoice function.
        Dim listLines As ArrayList = d.ExecuteArrayList("sptInvoiceLineGetList")
        ' The line query reuses the @InvoiceKey added for sptInvoiceGet. The header and lines are
        ' both put in data before the tax call.
        data.Item("invoiceLines") = listLines.ToArray

        Dim avaTax As New AvalaraAvaTax
        Dim resp As New AvaTaxResponse(Nothing)

        ' The tax wrapper receives the whole response, after invoiceHeader and invoiceLines have
        ' been placed in data.
        resp = avaTax.createSalesTaxTransaction(response)

        If resp.hasError Then
          appendError(resp.errorMessage, "row", "", "")

        Else
          d.RemoveParameters()
          d.AddParameter("@InvoiceKey", u.OverrideNull(invoice.Item("InvoiceKey"), u.OverrideNull(invoice.Item("invoiceKey"), "")))
          ' totalTax and id from the tax service's reply become the stored sales tax amount and
          ' transaction id.
          d.AddParameter("@SalesTaxAmount", resp.resp.item("totalTax"))
          d.AddParameter("@SalesTaxTransactionID", resp.resp.item("id"))
          d.AddParameter("@UserKey", userKey)
          d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdateSalesTax")
          d.ExecNonQuery("sptInvoiceUpdateSalesTax")

          If d.ReturnValue < 0 Then
            appendError("-112")

          End If 'Errors Returned from Insert

        End If 'Errors Returned from Create
      End If

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reworks the tax transaction for every invoice listed by wkInvoicesToAdjustGet that already
    ''' has a transaction id, and writes a result message per invoice. It needs bill_salestaxadmin.
    ''' </summary>
    Public Function adjustInvoices(ByVal request As ASObject) As ASObject
      Dim dv As DataView
      If Not initRequest(request) Then Return response
      If Not loaded("loaded") Then packageSetup(data)
      If Not hasRight("bill_salestaxadmin", True) Then Return setResponseAccessDenied()

      d.RemoveParameters()

      dv = d.ExecuteDataView("wkInvoicesToAdjustGet")
      If dv.Count > 0 Then
        For Each item In dv

          d.RemoveParameters()
          d.AddParameter("@InvoiceKey", item("InvoiceKey"))

          data.Item("invoiceHeader") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"))

          ' An empty transaction id means no tax transaction exists yet, so that invoice is
          ' skipped and gets no message.
          If data.Item("invoiceHeader")("SalesTaxTransactionID") > "" Then


            'Get all lines associated with the invoice. N.B. invoiced, purchase, historical service transactions...leaving out support etc as caller
            '         determines that in the call of the populateInvoice function.
            Dim listLines As ArrayList = d.ExecuteArrayList("sptInvoiceLineGetList")

            data.Item("invoiceLines") = listLines.ToArray

            Dim avaTax As New AvalaraAvaTax
            Dim resp As New AvaTaxResponse(Nothing)

            ' As in calculateTax, the header and lines are put in data first, because the tax
            ' wrapper receives the response.
            resp = avaTax.adjustTransaction(response)

            ' The service's error message is stored against the invoice and also returned as a row
            ' error. Successful invoices are marked "Update successful". In both cases the loop
            ' carries on.
            If resp.hasError Then
              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", item("InvoiceKey"))
              d.AddParameter("@Message", resp.resp.Item("error").Item("message"))
              d.ExecNonQuery("wkInvoicesToAdjustUpdateMessage")
              appendError(resp.errorMessage, "row", "", "")
            Else
              d.RemoveParameters()
              d.AddParameter("@InvoiceKey", item("InvoiceKey"))
              d.AddParameter("@Message", "Update successful")
              d.ExecNonQuery("wkInvoicesToAdjustUpdateMessage")

            End If

          End If

        Next

      End If

      Return setResponse()
    End Function

    ''' <summary>
    ''' Voids the invoice's tax transaction with the external tax service. Only when the void
    ''' succeeds is the stored SalesTaxAmount set to 0.
    ''' </summary>
    Public Function voidInvoice(ByVal request As ASObject) As ASObject
      Dim invoice As ASObject
      If Not initRequest(request) Then Return response
      If Not loaded("loaded") Then packageSetup(data)
      If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

      invoice = parms.Item("invoice")

      Dim avaTax As New AvalaraAvaTax
      Dim resp As New AvaTaxResponse(Nothing)

      resp = avaTax.voidTransaction(invoice)

      If resp.hasError Then
        appendError(resp.errorMessage, "row", "", "")

      Else
        d.RemoveParameters()
        ' The key passes through Val and CLng, so only a number reaches the SQL text.
        d.ExecNonQuery(CommandType.Text, "Update tInvoice Set SalesTaxAmount = 0 Where InvoiceKey = " & CLng(Val(invoice.Item("InvoiceKey"))), True)

      End If

      Return setResponse()

    End Function
#End Region
    ''' <summary>
    ''' Appends a timestamped line to the billing log file. When PublicSiteAddress contains
    ''' "localhost", it does nothing.
    ''' </summary>
    Private Sub LogMessage(ByVal msg As String)
      If u.GetAppSetting("PublicSiteAddress").Contains("localhost") Then Return

      WriteToFile("D:\Websites\Admin Plat\platinum\jaldelio\logs\billing.wjlog", Now.ToString & " " & msg, True)

    End Sub
    ''' <summary>
    ''' Opens the file for each call and closes it after writing. In append mode each text gets its
    ''' own line; otherwise the file is replaced with the text and no line break is added.
    ''' </summary>
    Private Sub WriteToFile(ByVal sPath As String, ByVal sText As String, Optional bAppend As Boolean = False)
      Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(sPath, bAppend)
      If bAppend Then
        sw.WriteLine(sText)
      Else
        sw.Write(sText)
      End If

      sw.Close()
    End Sub
  End Class

End Namespace
