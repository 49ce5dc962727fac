' Server-side actions on vendor invoices and purchase orders, each taking a client request object
' and returning the response built by setResponse. Every action first calls initRequest and, if it
' fails, returns the prepared response unchanged. Otherwise the action reads inputs from parms,
' runs stored procedures or text SQL through the shared DB helper, and writes results into data or
' errors through appendError. The DB parameter list is shared state, so each call clears it with
' RemoveParameters before adding its own parameters, and output values must be read before the
' next clear. Where a procedure's return value is checked, LogEvent runs only when no failure code
' came back.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.utils
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank

Namespace Purchasing
  Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Voucher Processes"
    ''' <summary>
    ''' Sets the voucher given by VoucherKey to status 3 with the approver's comments, logs the
    ''' rejection and mails the voucher's creator. The reply carries status 3 and the comments.
    ''' </summary>
    Public Function reject(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim oFunctions As New Framework.Functions
      Dim oSession As New Framework.DBSession
      Dim lret As Integer
      Dim VoucherCreatedByKey As System.Int64
      Dim VendorID As String = ""
      Dim InvoiceNumber As String = ""

      oSession.Load("user", userKey, False)

      ' A blank or missing VoucherKey becomes 0, and the lookup and update below still run with
      ' that key.
      Dim voucherKey As System.Int64 = OverrideBlank(parms.Item("VoucherKey"), 0, "")
      Dim comments As String = OverrideBlank(parms.Item("ApprovalComments"), "")

      Dim Description As String = ""

      ' Creator, invoice number and vendor are read before the status update so the log text and
      ' email can quote them. If no row comes back, all three keep their defaults of 0 and empty.
      With DB
        .RemoveParameters(False)
        .AddParameter("@VoucherKey", voucherKey, 0, 0)
        Dim row As DataRow = .ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

        If Not IsNothing(row) Then
          VoucherCreatedByKey = OverrideNull(row.Item("CreatedByKey"), 0)
          InvoiceNumber = OverrideNull(row.Item("InvoiceNumber"), "")
          VendorID = OverrideNull(row.Item("VendorID"), "")
        End If
      End With

      Dim createdByEmail As String = ""
      Dim VoucherCreatedByRow As DataRow = oFunctions.GetUserRow(VoucherCreatedByKey)
      If Not IsNothing(VoucherCreatedByRow) Then
        createdByEmail = OverrideNull(VoucherCreatedByRow("Email"), "")
      End If
      Dim approverEmail As String = ""
      Dim approverRow As DataRow = oFunctions.GetUserRow(userKey)
      If Not IsNothing(approverRow) Then
        approverEmail = OverrideNull(approverRow("Email"), "")
      End If

      With DB
        .RemoveParameters(False)
        .AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
        .AddParameter("@Status", SqlDbType.SmallInt, 3)
        .AddParameter("@ApprovedDate", DBNull.Value, 0, 0)
        .AddParameter("@ApprovalComments", comments, 0, 0)
        .ExecNonQuery("sptVoucherUpdateStatus")
      End With

      ' Example: comments "Wrong amount" on invoice 1001 give "Vendor invoice 1001 was rejected
      ' with comments: Wrong amount". Empty comments drop the suffix.
      If comments.Length > 0 Then
        Description = "Vendor invoice " + InvoiceNumber + " was rejected with comments: " + comments
      Else
        Description = "Vendor invoice " + InvoiceNumber + " was rejected."
      End If

      oFunctions.LogEvent(oSession, "Vendor Invoice", voucherKey, "Rejected", 0, Description, InvoiceNumber, VendorID, 0)

      Dim oSMTP As New Framework.SMTP(companyKey)
      ' Mail goes only when the creator has an address that differs from the approver's, so
      ' someone rejecting their own invoice gets no message. The approver's address is the sender,
      ' and line breaks in the comments become <br> in the HTML body.
      If createdByEmail.Length > 0 Then
        If createdByEmail <> approverEmail Then
          Dim htmlBody As String = "Your vendor invoice has been rejected.<br>"
          htmlBody = htmlBody + "<b>Invoice Number:</b> " + InvoiceNumber + "<br>"
          htmlBody = htmlBody + "<b>Comments:</b> " + Replace(OverrideNull(comments), vbCrLf, "<br>")

          With oSMTP
            .Subject = "Your vendor invoice has been rejected"
            .AddTo(OverrideNull(createdByEmail), "")
            .From = approverEmail
            .SetHTMLBody(htmlBody)
            .SendIndividual = True
            .SendMail("", "", 0)
          End With
        End If
      End If

      lret = 3
      data.Add("status", lret)
      data.Add("ApprovalComments", comments)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Calls sptVoucherUnApprove and turns each known negative return value into a user-facing
    ''' error. The reply's status is the voucher's current status on failure and 1 on success.
    ''' </summary>
    Public Function unapprove(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim oFunctions As New Framework.Functions
      Dim oSession As New Framework.DBSession
      Dim lret As Integer
      Dim InvoiceNumber As String = ""
      Dim VendorID As String = ""
      oSession.Load("user", userKey, False)

      Dim voucherKey As System.Int64 = OverrideBlank(parms.Item("VoucherKey"), 0, "")

      ' Starts at 1 and is then replaced by the stored Status, where null also gives 1. A refused
      ' unapprove therefore reports the status the voucher still has.
      lret = 1

      With DB
        .RemoveParameters(False)
        .AddParameter("@VoucherKey", voucherKey, 0, 0)
        Dim row As DataRow = .ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

        If Not IsNothing(row) Then
          InvoiceNumber = OverrideNull(row.Item("InvoiceNumber"), "")
          VendorID = OverrideNull(row.Item("VendorID"), "")
          lret = OverrideNull(row.Item("Status"), 1)
        End If
      End With

      With DB
        .RemoveParameters(False)
        .AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
        .ExecNonQuery("sptVoucherUnApprove")

        ' Any negative value skips the log and keeps the old status. Values outside -1 to -6 also
        ' add no error text.
        If .ReturnValue < 0 Then
          Select Case .ReturnValue
            Case -6
              appendError("The vendor invoice has posted to WIP and can not be unapproved", "row", "", "")
            Case -1
              appendError("The vendor invoice has been posted and can not be unapproved", "row", "", "")
            Case -2
              appendError("Payments have been applied against the vendor invoice and it can not be unapproved", "row", "", "")
            Case -3
              appendError("The vendor invoice has been billed and posted to WIP and can not be approved", "row", "", "")
            Case -4
              appendError("The credit has been applied to other invoices and can not be unapproved", "row", "", "")
            Case -5
              appendError("You can not unapprove a vendor invoice that has been billed or Written Off", "row", "", "")
          End Select
        Else
          oFunctions.LogEvent(oSession, "Vendor Invoice", voucherKey, "Unapproved", 0, "Vendor invoice " + InvoiceNumber + " was unapproved", InvoiceNumber, VendorID, 0)

          lret = 1
        End If
      End With

      data.Add("status", lret)
      Return setResponse()
    End Function
#End Region

#Region "WriteOff/WriteUp"
    ''' <summary>
    ''' Marks one voucher line as billed at BillableCost on PostingDate by updating tVoucherDetail
    ''' directly, then rolls up the project and logs the event. Voucher identity comes from the
    ''' nested header object, while line values come from the top level of parms.
    ''' </summary>
    Public Function markBilled(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim VoucherKey As System.Int64 = OverrideBlank(parms("header")("VoucherKey"), 0, "")
      Dim LineNumber As String = OverrideBlank(parms.Item("LineNumber"))
      Dim InvoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
      Dim VendorID As String = OverrideBlank(parms("header")("VendorID"))
      Dim VoucherDetailKey As System.Int64 = OverrideBlank(parms.Item("VoucherDetailKey"), 0, "")

      Dim ProjectKey As System.Int64 = OverrideBlank(parms.Item("ProjectKey"), 0, "")
      Dim PostingDate As String = OverrideBlank(parms.Item("PostingDate"), "")
      ' Rounded to cents before being concatenated into the SQL text, so 12.3456 becomes 12.35.
      Dim BillableCost As Double = OverrideBlank(parms.Item("BillableCost"), 0.00, "", 2)
      BillableCost = Round(BillableCost, 2)

      Dim sSQL As String = ""

      ' One statement resets WriteOff and InvoiceLineKey to 0 and also records the amount and date
      ' billed.
      sSQL = "update tVoucherDetail set WriteOff = 0, InvoiceLineKey = 0, "
      sSQL = sSQL & "AmountBilled = " & BillableCost
      ' Single quotes in the date text are doubled so the value stays one SQL string literal.
      sSQL = sSQL & ", DateBilled = '" & Replace(PostingDate, "'", "''") & "'"
      sSQL = sSQL & " where VoucherDetailKey = " & VoucherDetailKey

      DB.ExecNonQuery(CommandType.Text, sSQL, True)

      Dim oFunctions As New Framework.Functions

      ' Rollup runs only for a positive project key, so lines with no project skip it.
      If ProjectKey > 0 Then
        oFunctions.ProjectRollup(0, ProjectKey, ProjectRollupTranType.Other, 1, 1, 1, 1, 1, 0)
      End If

      oFunctions.LogEvent(Me.companyKey, Me.userKey, "Vendor Invoice", VoucherKey, "Billed", 0, "Vendor Invoice " + InvoiceNumber + ", Line " + LineNumber + " was billed", InvoiceNumber, VendorID, 0)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reverses a mark-billed on one voucher line through spProcessWIPUndoMarkBilled, asking it to
    ''' roll up the project as well, and logs the change unless the project is closed.
    ''' </summary>
    Public Function markUnbilled(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim VoucherKey As System.Int64 = OverrideBlank(parms("header")("VoucherKey"), 0, "")
      Dim LineNumber As String = OverrideBlank(parms.Item("LineNumber"))
      Dim InvoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
      Dim VendorID As String = OverrideBlank(parms("header")("VendorID"))
      Dim VoucherDetailKey As System.Int64 = OverrideBlank(parms.Item("VoucherDetailKey"), 0, "")

      With DB
        .RemoveParameters(False)
        .AddParameter("@EntityKey", VoucherDetailKey, 0, 0)
        .AddParameter("@WOType", "VOUCHER", 0, 0)
        .AddParameter("@Rollup", 1, 0, 0)
        .ExecNonQuery("spProcessWIPUndoMarkBilled")
      End With

      ' -2 is the closed-project refusal. Every other return value, including other negatives, is
      ' treated as success and logged.
      If DB.ReturnValue = -2 Then
        appendError("The transaction can not be reopened because the project is closed", "row", "", "")
      Else
        Dim oFunctions As New Framework.Functions
        oFunctions.LogEvent(Me.companyKey, Me.userKey, "Vendor Invoice", VoucherKey, "Unbilled", 0, "Vendor Invoice " + InvoiceNumber + ", Line " + LineNumber + " was unbilled", InvoiceNumber, VendorID, 0)

      End If
      Return setResponse()
    End Function
#End Region

#Region "Orders"

    ''' <summary>
    ''' Returns the balance of the prebill accrual GL account named in preferences, computed as
    ''' credits minus debits up to and including AsOfDate.
    ''' </summary>
    Public Function orderGetAccrualAccountBalance(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim oFunctions As New Framework.Functions

      ' Only a positive key adds a company filter, so 0 and -1 both return all companies.
      Dim glCompanyKey As System.Int64 = OverrideBlank(parms.Item("GLCompanyKey"), -1, "") '-1 means all
      Dim asOfDate As String = parms.Item("AsOfDate")

      Dim prefRow As DataRow = oFunctions.GetPreferenceRow(companyKey)
      ' A missing preference gives key 0, and the sum then covers only rows with GLAccountKey 0.
      Dim accountAccrualGLAccountKey = OverrideBlank(prefRow("POPrebillAccrualAccountKey"), 0, "")

      Dim balance As Double
      Dim sSQL As String
      ' Example: rows crediting 500 and debiting 200 give 300. With no matching rows the sum is
      ' null, and OverrideNull turns it into 0.
      sSQL = "select sum(HCredit - HDebit) from tTransaction (nolock) where GLAccountKey = " & accountAccrualGLAccountKey

      If glCompanyKey > 0 Then
        sSQL = sSQL & " and GLCompanyKey = " & glCompanyKey
      End If

      sSQL = sSQL & " and TransactionDate <= " & "'" & Replace(asOfDate, "'", "''") & "' "

      balance = OverrideNull(DB.ExecScalar(CommandType.Text, sSQL), 0, 2)

      data("balance") = balance

      Return setResponse()
    End Function

    ''' <summary>
    ''' Fetches order and accrual detail for one purchase order, optionally limited to the IO and BC
    ''' date ranges. It returns the procedure's first two result sets as orderdetails and
    ''' accrualdetails.
    ''' </summary>
    Public Function orderGetAccrualDetails(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If
      Dim poKey As System.Int64 = OverrideBlank(parms.Item("PurchaseOrderKey"), 0, "")
      Dim asOfDate As String = OverrideBlank(parms.Item("AsOfDate"), "")

      DB.RemoveParameters(False)
      DB.AddParameter("@PurchaseOrderKey", poKey, 0, 0)
      DB.AddParameter("@AsOfDate", DBValue(asOfDate), 0, 0)

      Dim IODateRange As System.Int64 = OverrideBlank(parms.Item("IODateRange"), 0, "")
      Dim IOBeginDate As String = OverrideBlank(parms.Item("IOBeginDate"), "")
      Dim IOEndDate As String = OverrideBlank(parms.Item("IOEndDate"), "")
      Dim BCDateRange As System.Int64 = OverrideBlank(parms.Item("BCDateRange"), 0, "")
      Dim BCBeginDate As String = OverrideBlank(parms.Item("BCBeginDate"), "")
      Dim BCEndDate As String = OverrideBlank(parms.Item("BCEndDate"), "")

      ' This clear discards the parameters added just above, so only the list built from here on
      ' reaches the procedure.
      DB.RemoveParameters(False)
      DB.AddParameter("@PurchaseOrderKey", poKey, 0, 0)
      DB.AddParameter("@AsOfDate", DBValue(asOfDate), 0, 0)
      ' A range flag of 0 leaves out both date parameters for that range.
      If IODateRange <> 0 Then
        DB.AddParameter("@IOBeginDate", DBValue(IOBeginDate), 0, 0)
        DB.AddParameter("@IOEndDate", DBValue(IOEndDate), 0, 0)
      End If
      If BCDateRange <> 0 Then
        DB.AddParameter("@BCBeginDate", DBValue(BCBeginDate), 0, 0)
        DB.AddParameter("@BCEndDate", DBValue(BCEndDate), 0, 0)
      End If

      Dim ds As DataSet = DB.ExecuteDataset("sptTransactionOrderAccrualGetDetail")

      ' Table order matters: the procedure must return the order rows first and the accrual rows
      ' second.
      addTable(ds.Tables(0), "orderdetails", "")
      addTable(ds.Tables(1), "accrualdetails", "")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reopens or closes the selected purchase order lines. When closing, it also completes the
    ''' accrual of the parent order and can post the resulting reversal voucher.
    ''' </summary>
    Public Function orderDetailChangeClose(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim selected As Array = parms.Item("selected")
      Dim closed As Integer = CInt(parms.Item("closed"))
      Dim postingDate As String = CStr(parms.Item("postingDate"))
      Dim autoPostReversal As Integer = CInt(parms.Item("autoPostReversal"))
      Dim proccessAllSpots As Integer = OverrideBlank(parms.Item("processAllSpots"), 1, "")

      Dim podKey As System.Int64
      Dim poKey As System.Int64

      ' closed is compared with False, which converts to 0. A value of 0 reopens each line,
      ' passing the given flag. Any other value takes the closing branch, which always sends 1.
      If closed = False Then
        For Each item In selected
          ' Items without a positive PurchaseOrderDetailKey are skipped.
          podKey = OverrideBlank(item("PurchaseOrderDetailKey"))
          If podKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, podKey, 0, 0)
            DB.AddParameter("@Closed", closed, 0, 0)
            DB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            DB.AddParameter("@ProcessAllSpots", proccessAllSpots, 0, 0)
            DB.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            DB.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
          End If
        Next
      Else
        For Each item In selected
          podKey = OverrideBlank(item("PurchaseOrderDetailKey"))
          ' poKey is overwritten for every item. After the loop it holds the last item's order
          ' key, so only that order is completed below.
          poKey = OverrideBlank(item("PurchaseOrderKey"))
          If podKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, podKey, 0, 0)
            DB.AddParameter("@Closed", 1, 0, 0)
            DB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            DB.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
            DB.AddParameter("@CompleteAccrual", SqlDbType.Int, 16, 0, 0, 0)
            DB.AddParameter("@ProcessAllSpots", proccessAllSpots, 0, 0)
            DB.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            DB.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
          End If
        Next

        '//Next close the parent purchase order
        If poKey > 0 Then
          Dim lngVoucherKey As System.Int64

          DB.RemoveParameters(False)
          DB.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poKey, 0, 0)
          DB.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
          DB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
          DB.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
          DB.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
          DB.ExecNonQuery("sptPurchaseOrderCompleteAccrual")

          If autoPostReversal = 1 Then
            ' The output @VoucherKey must be read before RemoveParameters clears the list. A
            ' result of 0 or null means nothing is posted.
            lngVoucherKey = OverrideNull(DB.GetParameterValue("@VoucherKey"), 0)
            If lngVoucherKey > 0 Then
              ' A posting failure is turned into an error in the response instead of propagating
              ' as an exception.
              Try
                DB.RemoveParameters(False)
                DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                DB.AddParameter("@VoucherKey", SqlDbType.Int, lngVoucherKey)
                DB.AddParameter("@Prepost", SqlDbType.Int, 0)
                DB.AddParameter("@CreateTemp", SqlDbType.Int, 1)
                DB.AddParameter("@CheckClosedDate", SqlDbType.Int, 0)
                DB.ExecNonQuery("spGLPostVoucher")
              Catch ex As Exception
                appendError("The reversal voucher could not be posted: " & ex.Message, "row", "", "")
              End Try
            End If
          End If
        End If
      End If

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reopens or closes whole purchase orders from the selection. Closing handles each order in
    ''' turn, may post its reversal voucher, and finishes with one project rollup over the whole
    ''' selection.
    ''' </summary>
    Public Function orderChangeClose(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True, False) Then
        Return response
      End If

      Dim selected As Array = parms.Item("selected")
      Dim closed As Integer = CInt(parms.Item("closed"))
      Dim postingDate As String = CStr(parms.Item("postingDate"))
      Dim autoPostReversal As Integer = CInt(parms.Item("autoPostReversal"))
      Dim prebilledOnly As Integer = CInt(parms.Item("prebilledOnly"))
      Dim POKind As System.Int64
      Dim poKey As System.Int64
      Dim IODateRange As System.Int64 = OverrideBlank(parms.Item("IODateRange"), 0, "")
      Dim IOBeginDate As String = OverrideBlank(parms.Item("IOBeginDate"), "")
      Dim IOEndDate As String = OverrideBlank(parms.Item("IOEndDate"), "")
      Dim BCDateRange As System.Int64 = OverrideBlank(parms.Item("BCDateRange"), 0, "")
      Dim BCBeginDate As String = OverrideBlank(parms.Item("BCBeginDate"), "")
      Dim BCEndDate As String = OverrideBlank(parms.Item("BCEndDate"), "")

      ' As in the line-level version, 0 reopens through sptPurchaseOrderChangeClose and any other
      ' value closes through sptPurchaseOrderClose.
      If closed = False Then
        For Each item In selected
          poKey = OverrideBlank(item("PurchaseOrderKey"))
          If poKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poKey, 0, 0)
            DB.AddParameter("@Closed", closed, 0, 0)
            DB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            DB.ExecNonQuery("sptPurchaseOrderChangeClose")
          End If
        Next
      Else
        Dim lngVoucherKey As System.Int64

        For Each item In selected
          poKey = OverrideBlank(item("PurchaseOrderKey"))
          POKind = OverrideBlank(item("POKind"))
          If poKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poKey, 0, 0)
            DB.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            DB.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
            DB.AddParameter("@PrebilledOnly", SqlDbType.Int, 16, prebilledOnly, 0, 0)
            ' Per-order rollup is passed as 0, and projectRollup is called once for the whole
            ' selection after the loop.
            DB.AddParameter("@ProjectRollup", SqlDbType.Int, 16, 0, 0, 0)

            ' The range applied follows POKind: 1 takes the IO dates and 2 takes the BC dates,
            ' each only when its flag is nonzero. For example, POKind 2 with BCDateRange 1 sends
            ' BCBeginDate and BCEndDate, and any other kind gets no range.
            If IODateRange <> 0 And POKind = 1 Then
              DB.AddParameter("@BeginDate", DBValue(IOBeginDate), 0, 0)
              DB.AddParameter("@EndDate", DBValue(IOEndDate), 0, 0)
            End If

            If BCDateRange <> 0 And POKind = 2 Then
              DB.AddParameter("@BeginDate", DBValue(BCBeginDate), 0, 0)
              DB.AddParameter("@EndDate", DBValue(BCEndDate), 0, 0)
            End If

            DB.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)

            DB.ExecNonQuery("sptPurchaseOrderClose")

            If autoPostReversal = 1 Then
              ' Read for each order right after its own close call and before the list is cleared,
              ' so each order's reversal voucher is posted separately.
              lngVoucherKey = OverrideNull(DB.GetParameterValue("@VoucherKey"), 0)
              If lngVoucherKey > 0 Then
                Try
                  DB.RemoveParameters(False)
                  DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                  DB.AddParameter("@VoucherKey", SqlDbType.Int, lngVoucherKey)
                  DB.AddParameter("@Prepost", SqlDbType.Int, 0)
                  DB.AddParameter("@CreateTemp", SqlDbType.Int, 1)
                  DB.AddParameter("@CheckClosedDate", SqlDbType.Int, 0)
                  DB.ExecNonQuery("spGLPostVoucher")
                Catch ex As Exception
                  appendError("The reversal voucher could not be posted: " & ex.Message, "row", "", "")
                End Try
              End If
            End If

          End If
        Next

        ' Runs only on the closing branch, so reopening orders triggers no rollup here.
        projectRollup(selected)
      End If

      Return setResponse()
    End Function

#End Region 'Orders

  End Class
End Namespace
