' Saves a voucher's child rows (detail lines, payment applications, credits and per-line sales
' taxes) and sets its approval status, each through a stored procedure or text command on the
' shared d object. Every call starts with RemoveParameters, so values from the previous call never
' reach the next one. Non-success return codes become messages through appendError, tagged "row",
' "prepayments" or "credits", and do not stop the save. insertLine writes an old-to-new key pair
' into the #KeyMap temporary table, which must already exist on the connection. It also collects
' project keys in htProjectKeys, which projectRollup later joins into one list for a single rollup
' call.
Imports System.Data
Imports System.Data.SqlClient

Namespace Purchasing
Partial Public Class Voucher
  Inherits TransactionEntryBase
  Implements GALTEVIO.Framework.IValidation

#Region " Class Member Declarations "
#End Region

#Region " Detail Line Functions "

#Region " Voucher Insert "
  ''' <summary>
  ''' Inserts one detail line from the client object and returns its new VoucherDetailKey. It
  ''' returns 0 when ErrorCount is nonzero or the procedure returns a negative code. After a
  ''' successful insert it records the key mapping, writes billing fields for imported lines,
  ''' remembers the project and saves the line's taxes, in that order.
  ''' </summary>
  Private Function insertLine(ByVal item As Com.TheSilentGroup.Fluorine.ASObject) As Long

    Dim lsSQL As String = ""
    Dim llHeaderVoucherKey As Long = -1
    Dim llVoucherDetailKey As Long = -1
    Dim llPreviousVoucherDetailKey As Long = -1

    ' The header key is kept for saveLineSalesTaxes, and the incoming detail key becomes OldKey in
    ' #KeyMap. For a line that was never saved, that key is 0.
    llHeaderVoucherKey = u.OverrideBlank(item("VoucherKey"), 0)
    Dim llProjectKey As Long = u.OverrideBlank(item("ProjectKey"), 0)

    llPreviousVoucherDetailKey = u.OverrideBlank(item("VoucherDetailKey"), 0)
    ' Clears parameters left by any earlier call on the shared object; each call in this file
    ' begins the same way.
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", _
      SqlDbType.Int, _
      16, _
      u.OverrideBlank(item("VoucherKey"), 0))
    d.AddParameter("@PurchaseOrderDetailKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("PurchaseOrderDetailKey"), 0), 0))
    d.AddParameter("@ClientKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("ClientKey"), 0), 0))
    d.AddParameter("@ProjectKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(llProjectKey, 0))
    d.AddParameter("@TaskKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("TaskKey"), 0), 0))
    d.AddParameter("@ItemKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("ItemKey"), 0), 0))
    d.AddParameter("@ClassKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("ClassKey"), 0), 0))
    d.AddParameter("@ShortDescription", _
      SqlDbType.VarChar, _
      2000, _
      u.DBValue(u.OverrideBlank(item("ShortDescription"))))
    d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(item("Quantity"), 0.0, "", 4)))
    d.AddParameter("@UnitCost", _
            SqlDbType.Money, _
            16, _
            u.DBValue(u.OverrideBlank(item("UnitCost"), 0.0, "", 4)))
    d.AddParameter("@UnitDescription", _
      SqlDbType.VarChar, _
      30, _
      u.DBValue(u.OverrideBlank(item("UnitDescription"))))
    d.AddParameter("@TotalCost", _
            SqlDbType.Money, _
            16, _
            u.DBValue(u.OverrideBlank(item("TotalCost"), 0.0, "", 2)))
    d.AddParameter("@UnitRate", _
      SqlDbType.Money, _
      16, _
      u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 4)))
    d.AddParameter("@Billable", _
            SqlDbType.TinyInt, _
            16, _
            u.DBValue(u.OverrideBlank(item("Billable"), 0)))
    d.AddParameterDec("@Markup", u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 4)))
    d.AddParameter("@BillableCost", _
            SqlDbType.Money, _
            16, _
            u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)))
    d.AddParameter("@ExpenseAccountKey", _
            SqlDbType.Int, _
            16, _
            u.DBValue(u.OverrideBlank(item("ExpenseAccountKey"), 0), 0))
    d.AddParameter("@Taxable", _
            SqlDbType.TinyInt, _
            16, _
            u.DBValue(u.OverrideBlank(item("Taxable"), 0)))
    d.AddParameter("@Taxable2", _
            SqlDbType.TinyInt, _
            16, _
            u.DBValue(u.OverrideBlank(item("Taxable2"), 0)))
    d.AddParameter("@LastVoucher", _
            SqlDbType.TinyInt, _
            16, _
            u.DBValue(u.OverrideBlank(item("LastVoucher"), 0)))
    d.AddParameter("@OfficeKey", _
            u.DBValue(u.OverrideBlank(item("OfficeKey"), 0), 0))
    d.AddParameter("@DepartmentKey", _
            u.DBValue(u.OverrideBlank(item("DepartmentKey"), 0), 0))

    'Just pass 0 for now so we don't get the error about project being
    '-- inactive when there's no project key
    d.AddParameter("@CheckProject", 0)
    d.AddParameterDec("@Commission", u.DBValue(u.OverrideBlank(item("Commission"), 0.0, "", 4)))


    'Bug 4798
    d.AddParameter("@GrossAmount", _
            SqlDbType.Money, _
            16, _
            u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)))

    d.AddParameter("@PCurrencyID", _
                   SqlDbType.VarChar, _
                   10, _
                   u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")))
    ' A blank exchange rate defaults to 1.0, so a line without currency data is sent with rate 1.
    d.AddParameter("@PExchangeRate", _
                   SqlDbType.Decimal, _
                   16, _
                   u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), _
                   24, _
                   7)
    d.AddParameter("@PTotalCost", _
                   SqlDbType.Money, _
                   16, _
                   u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)))

    ' The identity output is read back with GetIdentity below, and only when the return value is 0
    ' or more.
    d.AddIdentity("@oIdentity")

    d.ExecNonQuery("sptVoucherDetailInsert")

    ' A return of -1 or -2 adds a message. Any other negative code adds none, but the method still
    ' falls through to return 0.
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          appendError("This value could not be added", "row")
        ElseIf d.ReturnValue = -2 Then
          appendError("The Project Status on the selected project does not allow Expenses to be added", "row")
        End If
      Else
        llVoucherDetailKey = d.GetIdentity("@oIdentity")

        ' Chooses the Entity tag. A line linked to a purchase order detail uses 'pos', 'ios' or
        ' 'bos' for POKind 0, 1 or 2. A line with a non-empty SourceDate uses 'ers', and any other
        ' line uses 'lines'.
        If u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, "") > 0 Then
          Select Case u.OverrideBlank(item("POKind"), 0)
            Case 0 : lsSQL = "insert #KeyMap (Entity, OldKey, NewKey) Values ('pos' "
            Case 1 : lsSQL = "insert #KeyMap (Entity, OldKey, NewKey) Values ('ios' "
            Case 2 : lsSQL = "insert #KeyMap (Entity, OldKey, NewKey) Values ('bos' "
          End Select
        ElseIf u.OverrideBlank(item("SourceDate"), "").Length > 0 Then
          lsSQL = "insert #KeyMap (Entity, OldKey, NewKey) Values ('ers' "
        Else
          lsSQL = "insert #KeyMap (Entity, OldKey, NewKey) Values ('lines' "
        End If
        ' Example: a line with no PO link or SourceDate, previous key 0 and new key 512 gives
        ' insert #KeyMap (Entity, OldKey, NewKey) Values ('lines' , 0, 512).
        lsSQL += ", " & CStr(llPreviousVoucherDetailKey)
        lsSQL += ", " & CStr(llVoucherDetailKey)
        lsSQL += ")"

        ' The text command carries its values inline, so the insert parameters are cleared first.
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, lsSQL, True)

        'Process invoice line for Purchase orders data here
        If u.OverrideBlank(item("Import"), False, "") Then
          Dim dtDate As Object = DBNull.Value

          ' DateBilled is set only when the line is written off or already has an invoice line
          ' key. In that case a blank DateBilled falls back to today's short date string;
          ' otherwise DBNull is stored.
          If u.OverrideBlank(item("WriteOff"), 0, "") = 1 Or Not IsDBNull(item("InvoiceLineKey")) Then
            dtDate = CStr(u.OverrideBlank(item("DateBilled"), CStr(Today().ToShortDateString())))
          End If

          lsSQL = "UPDATE tVoucherDetail SET"
          lsSQL += " WriteOff = @WriteOff"
          lsSQL &= " ," & "InvoiceLineKey = @InvoiceLineKey"
          lsSQL += " ," + "AmountBilled = @AmountBilled"
          lsSQL += " ," + "DateBilled = @DateBilled"
          lsSQL += " WHERE VoucherDetailKey = " & CStr(llVoucherDetailKey)

          d.RemoveParameters(False)
          d.AddParameter("@WriteOff", _
                  SqlDbType.TinyInt, _
                  16, _
                  u.OverrideBlank(item("WriteOff"), 0, ""))
          ' A DBNull invoice line key stays null instead of becoming 0.
          d.AddParameter("@InvoiceLineKey", _
                  SqlDbType.Int, _
                  16, _
                  IIf(IsDBNull(item("InvoiceLineKey")), DBNull.Value, u.OverrideBlank(item("InvoiceLineKey"), 0, "")))
          d.AddParameter("@AmountBilled", _
                  SqlDbType.Money, _
                  16, _
                  u.OverrideBlank(item("AmountBilled"), 0.0, "", 2))
          d.AddParameter("@DateBilled", _
                  SqlDbType.VarChar, _
                  50, _
                  dtDate)
          d.ExecNonQuery(CommandType.Text, lsSQL, True)
        End If

        ' Only positive project keys are collected. The string key means a project used on several
        ' lines is added once and rolled up once.
        If llProjectKey > 0 Then
          If Not htProjectKeys.Contains(llProjectKey.ToString) Then
            htProjectKeys.Add(llProjectKey.ToString, llProjectKey)
          End If
        End If

        ' Runs only after the new detail key is known, since the tax procedure needs both the
        ' header key and the detail key.
        Me.saveLineSalesTaxes(llHeaderVoucherKey, llVoucherDetailKey, u.OverrideBlank(item("SalesTaxAmount"), 0.0, "", 2), u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2), u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2))

        Return llVoucherDetailKey
      End If
    End If
    Return 0
  End Function
#End Region
#End Region

#Region " Payment Functions "
  ''' <summary>
  ''' Saves one payment application for this voucher and returns the raw code from
  ''' sptPaymentDetailUpdate. It returns -9999 if an exception occurs before the code is read. Codes
  ''' of 0 or below add a "prepayments" error tagged with the payment detail key: -2 means more than
  ''' the payment amount, -1 means more than the invoice total, and anything else gets a generic
  ''' message. GL account, office and department are always sent as null, and quantity and unit
  ''' amount as 0.
  ''' </summary>
  Private Function updatePayment(ByVal val As Com.TheSilentGroup.Fluorine.ASObject) As Long

    Dim llPaymentDetailKey As Long = u.OverrideBlank(val.Item("PaymentDetailKey"), 0)
    Dim liReturnCode As Long = -9999

    Try
      d.RemoveParameters(False)
      d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.OverrideBlank(val.Item("PaymentDetailKey"), 0))
      d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val.Item("PaymentKey"), 0))
      d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val.Item("ClassKey"), 0))
      d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(val.Item("VoucherKey"), 0))
      d.AddParameter("@Description", SqlDbType.VarChar, 500, u.OverrideBlank(val.Item("Description"), ""))
      d.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
      d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
      d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val.Item("DiscAmount"), 0.0, "", 2))
      d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val.Item("Amount"), 0.0, "", 2))
      d.AddParameter("@OfficeKey", DBNull.Value)
      d.AddParameter("@DepartmentKey", DBNull.Value)
      d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val.Item("Exclude1099"), 0.0, "", 2))
      d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
      'Bug 3733: Prepayment Altenation
      d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, u.OverrideBlank(val.Item("Prepay"), 0))

      d.ExecNonQuery("sptPaymentDetailUpdate")
      liReturnCode = d.ReturnValue
      If liReturnCode <= 0 Then
        If liReturnCode = -2 Then
          Me.appendError("You can not apply more than the amount of the payment", "prepayments", llPaymentDetailKey)
        ElseIf liReturnCode = -1 Then
          Me.appendError("You can not apply more than the total amount of the invoice", "prepayments", llPaymentDetailKey)
        Else
          Me.appendError("Error saving a payment: error " & liReturnCode, "prepayments", llPaymentDetailKey)
        End If
      End If
    Catch ex As Exception
      Me.appendError("Error saving a payment: " + ex.Message, "prepayments", llPaymentDetailKey)
    End Try

    Return liReturnCode
  End Function

  ''' <summary>
  ''' Deletes one payment detail. The return code is checked only when ErrorCount is 0: -1 means
  ''' posted, -2 means a void transaction exists first, -3 means the detail lines failed, and any
  ''' other code of 0 or below gets a generic message. Exceptions are caught and added as a "row"
  ''' error.
  ''' </summary>
  Private Sub deletePayment(ByVal val As Com.TheSilentGroup.Fluorine.ASObject)
    Try
      d.RemoveParameters(False)
      d.AddParameter("@PaymentDetailKey", u.OverrideBlank(val.Item("PaymentDetailKey"), 0))
      d.ExecNonQuery("sptPaymentDetailDelete")
      If d.ErrorCount = 0 Then
        If d.ReturnValue <= 0 Then
          Select Case d.ReturnValue
            Case -1 : Me.appendError("You can not delete a posted transaction", "row")
            Case -2 : Me.appendError("You must first delete the void transaction before deleting this payment", "row")
            Case -3 : Me.appendError("The detail lines could not be deleted", "row")
            Case Else : Me.appendError("An unexpected error occurred, error " + CStr(d.ReturnValue), "row")
          End Select
        End If
      End If
    Catch ex As Exception
      Me.appendError("Error deleting a payment: " + ex.Message, "row")
    End Try
  End Sub
#End Region

#Region " Credit Functions "
  ''' <summary>
  ''' Saves one credit application and returns the credit key from the procedure's positive return
  ''' value. If the call returns 0 or less, or throws, the incoming key is returned instead. The
  ''' sign of mcVoucherTotal decides direction: with a total of 150 this voucher is the one
  ''' receiving the credit and item's VoucherKey is the credit voucher; with -40 the roles swap and
  ''' this voucher becomes the credit.
  ''' </summary>
  Private Function updateCredit(ByVal item As Com.TheSilentGroup.Fluorine.ASObject) As Long
    Dim llVoucherCreditKey As Long = u.OverrideBlank(item("VoucherCreditKey"), 0)
    Dim llVoucherKey As Long
    Dim llCreditVoucherKey As Object
    Dim lsDescription As String = u.OverrideBlank(item("Description"))
    Dim lcAmount As Double = u.OverrideBlank(item("Amount"), 0.0, "", 2)

    ' The amount is rounded to cents before being sent, so the over-apply checks compare
    ' two-decimal values.
    lcAmount = u.Round(lcAmount, 2)

    If mcVoucherTotal >= 0 Then
      llVoucherKey = mlVoucherKey
      llCreditVoucherKey = u.OverrideBlank(item("VoucherKey"), 0)
    Else
      llVoucherKey = u.OverrideBlank(item("VoucherKey"), 0)
      llCreditVoucherKey = mlVoucherKey
    End If

    Try
      d.RemoveParameters(False)
      d.AddParameter("@VoucherCreditKey", llVoucherCreditKey)
      d.AddParameter("@VoucherKey", llVoucherKey)
      d.AddParameter("@CreditVoucherKey", llCreditVoucherKey)
      d.AddParameter("@Description", lsDescription)
      d.AddParameter("@Amount", lcAmount)

      d.ExecNonQuery("sptVoucherCreditUpdate")
      If d.ReturnValue <= 0 Then
        Select Case d.ReturnValue
          Case -4 : Me.appendError("There was a problem with the total amount on the credit", "credits", llVoucherCreditKey)
          Case -2 : Me.appendError("You can not apply more than the total amount of the voucher", "credits", llVoucherCreditKey)
          Case -1 : Me.appendError("You can not apply more than the open amount of the credit", "credits", llVoucherCreditKey)
          Case Else : Me.appendError("There was a problem updating the credit", "credits", llVoucherCreditKey)
        End Select
      Else
        llVoucherCreditKey = d.ReturnValue
      End If

    Catch ex As Exception
      ' Exceptions are tagged "row" without a key, unlike the return-code errors above, which
      ' carry the credit key.
      Me.appendError("Error updating a credit: " + ex.Message, "row")
    End Try

    Return llVoucherCreditKey
  End Function
  ''' <summary>
  ''' Deletes one credit application. The procedure's return value is not inspected, so only an
  ''' exception produces an error.
  ''' </summary>
  Private Sub deleteCredit(ByVal item As Com.TheSilentGroup.Fluorine.ASObject)
    Dim llVoucherCreditKey As Long = u.OverrideBlank(item("VoucherCreditKey"), 0)

    Try
      d.RemoveParameters(False)
      d.AddParameter("@VoucherCreditKey", llVoucherCreditKey)
      d.ExecNonQuery("sptVoucherCreditDelete")
    Catch ex As Exception
      Me.appendError("Error deleting a credit: " + ex.Message, "row")
    End Try
  End Sub
#End Region

#Region " Project Rollup "
  ''' <summary>
  ''' Joins the collected project keys with "|" and makes one rollup call of the Voucher type;
  ''' projects 12 and 30 give "12|30" in the table's enumeration order. If no line had a positive
  ''' project key, an empty string is passed.
  ''' </summary>
  Private Sub projectRollup()

    Dim lsProjectKeys As String = ""
    Dim entry As DictionaryEntry

    For Each entry In htProjectKeys
      ' The separator goes in before every key except the first, so the list has no leading or
      ' trailing "|".
      If lsProjectKeys.Length > 0 Then lsProjectKeys += "|"
      lsProjectKeys &= entry.Key
    Next

    Dim f As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions()

    f.ProjectRollup(0, lsProjectKeys, GALTEVIO.Framework.ProjectRollupTranType.Voucher, 1, 1, 1, 1, 1, 0)

  End Sub
#End Region

#Region " Approval Functions "

  Private Sub saveLineSalesTaxes(voucherKey As Long, voucherDetailKey As Long, salesTaxAmount As Double, salesTax1Amount As Double, salesTax2Amount As Double)

    d.RemoveParameters(False)
    d.AddParameter("@VoucherDetailKey", voucherDetailKey)
    d.AddParameter("@VoucherKey", voucherKey)
    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
    d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, salesTax1Amount)
    d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, salesTax2Amount)
    d.AddParameter("@RollupToHeader", 0)
    d.ExecNonQuery("sptVoucherDetailUpdateTaxes")

  End Sub


  ''' <summary>
  ''' Sets the voucher's status to 4 through sptVoucherUpdateStatus, with today's short date string
  ''' as the approval date and null comments.
  ''' </summary>
  Private Sub approve(ByVal voucherKey As Long)

    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
    d.AddParameter("@Status", SqlDbType.SmallInt, 4)
    d.AddParameter("@ApprovedDate", Now.ToShortDateString)
    d.AddParameter("@ApprovalComments", DBNull.Value)
    d.ExecNonQuery("sptVoucherUpdateStatus")

  End Sub


#End Region


End Class
End Namespace
