' Saves one vendor invoice line received as an ASObject. It first calls the sptVoucherDetailUpdate
' procedure and turns any non-positive result into an error message filed under a list name. When
' the line was saved under a new key, it records the old and new keys in #KeyMap. Imported lines
' then get their billing fields and ordinary lines get a display order. Finally the project key is
' remembered in htProjectKeys and the line's sales taxes are saved through saveLineSalesTaxes.
' Each statement clears the parameters on d before adding its own, so the steps must run one after
' another.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.DataLayer

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.ORM

Namespace Purchasing
Partial Public Class Voucher
  Inherits TransactionEntryBase
  Implements IValidation

  ''' <summary>
  ''' Returns the saved line's key, or 0 when the save failed; failures are reported through
  ''' appendError rather than thrown to the caller.
  ''' </summary>
  Private Function updateLine(ByVal item As ASObject) As Long
    Dim sSql As String = ""
    Dim lVoucherKey As Long = 0
    Dim lProjectKey As Long = 0
    Dim lVoucherDetailKey As Long = 0
    ' The list name is the Entity written to #KeyMap and the list that appendError files errors
    ' under, and it decides whether DisplayOrder is set; it stays "lines" unless a case below
    ' changes it.
    Dim sRemovedFromList As String = "lines"

    Try
      lVoucherKey = u.OverrideBlank(item("VoucherKey"), 0, "")
      lProjectKey = u.OverrideBlank(item("ProjectKey"), 0, "")
      lVoucherDetailKey = u.OverrideBlank(item("VoucherDetailKey"), 0, "")
      ' A line tied to an order takes its list from POKind, for example PurchaseOrderDetailKey 57
      ' with POKind 1 gives "ios". A POKind outside 0 to 2 leaves "lines". A line with no order
      ' key but a SourceDate goes to "ers".
      If u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, "") > 0 Then
        Select Case u.OverrideBlank(item("POKind"), 0, "")
          Case 0
            sRemovedFromList = "pos"
          Case 1
            sRemovedFromList = "ios"
          Case 2
            sRemovedFromList = "bos"
        End Select
      ElseIf u.OverrideBlank(item("SourceDate"), "").Length > 0 Then
        sRemovedFromList = "ers"
      End If

      ' Clears whatever parameters an earlier command left, so only this line's values reach the
      ' procedure.
      d.RemoveParameters(False)
      d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("VoucherDetailKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(item("VoucherKey"), 0, ""), 0, 0)
      d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClientKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(lProjectKey, 0), 0, 0)
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@ShortDescription", SqlDbType.VarChar, 2000, u.DBValue(u.OverrideBlank(item("ShortDescription"))), 0, 0)
      d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(item("Quantity"), 0.0, "", 4)))
      d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitCost"), 0.0, "", 4)), 0, 0)
      d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription"))), 0, 0)
      d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("TotalCost"), 0.0, "", 2)), 0, 0)
      d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 4)), 0, 0)
      d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Billable"), 0, "")), 0, 0)
      d.AddParameterDec("@Markup", u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 4)))
      d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)), 0, 0)
      d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ExpenseAccountKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable"), 0, "")), 0, 0)
      d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable2"), 0, "")), 0, 0)

      d.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("LastVoucher"), 0, "")), 0, 0)
      d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(item("OfficeKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(item("DepartmentKey"), 0, ""), 0), 0, 0)
      d.AddParameter("@TargetGLCompanyKey", u.DBValue(u.OverrideBlank(item("TargetGLCompanyKey"), 0, ""), 0), 0, 0)
      ' ProjectRollup is always sent as 0 from here.
      d.AddParameter("@ProjectRollup", SqlDbType.TinyInt, 16, 0, 0, 0)
      d.AddParameterDec("@Commission", u.DBValue(u.OverrideBlank(item("Commission"), 0.0, "", 4)))
      d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)), 0, 0)

      d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")), 0, 0)
      ' A blank exchange rate defaults to 1.0, rounded to 6 places, and unlike its neighbours it
      ' is passed without DBValue.
      d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
      d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)), 0, 0)

      d.ExecNonQuery("sptVoucherDetailUpdate")
      ' A positive return value is the real line key. Zero also counts as failure and falls to
      ' Case Else, giving "error 0".
      If d.ReturnValue <= 0 Then
        Select Case d.ReturnValue
          Case -1 ' error -1 cannot add this value
            appendError("This value could not be added", sRemovedFromList, lVoucherDetailKey, "")
          Case -2 ' error -2: project status does not allow expenses
            appendError("The Project Status on the selected project does not allow Expenses to be added", sRemovedFromList, lVoucherDetailKey, "")
          Case -3 ' error -3: vendor invoice is posted
            appendError("The vendor invoice is already posted", sRemovedFromList, lVoucherDetailKey, "")
          Case -4 ' error -4. company mismatch
            appendError("The GL Company for the project does not match the company on the header or the target GL company", sRemovedFromList, lVoucherDetailKey, "")
          Case -5
            appendError("The order and the vendor invoice lines have different project currencies", sRemovedFromList, lVoucherDetailKey, "")
          Case Else
            appendError("Error saving a vendor invoice line: error " & d.ReturnValue, sRemovedFromList, lVoucherDetailKey, "")
        End Select
        ' Returning here skips the key mapping, billing fields, display order, project tracking
        ' and taxes for this line.
        Return 0
      End If

      Dim lVoucherDetailKeyReal As Long = d.ReturnValue
      ' A line sent with a temporary key, say -3, and stored as 1045 under "ios" adds the row
      ' ('ios', -3, 1045). Later steps can then translate the client's key. The insert needs
      ' #KeyMap to exist on the connection; otherwise it throws into the Catch.
      If Not lVoucherDetailKey = lVoucherDetailKeyReal Then
        ' The values are concatenated into the SQL text. The list name comes from the fixed
        ' literals above and both keys are Long.
        sSql = "insert #KeyMap (Entity, OldKey, NewKey) Values ('" & sRemovedFromList & "' "
        sSql += ", " & lVoucherDetailKey
        sSql += ", " & lVoucherDetailKeyReal
        sSql += ")"
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sSql, True)
      End If

      ' Imported lines also carry billing state, which the procedure call does not take, so it is
      ' written directly afterwards.
      If u.OverrideBlank(item("Import"), False, "") Then
        Dim oDateBilled As Object = DBNull.Value

        ' A billing date is kept only for written-off lines or lines with an invoice line key; a
        ' blank date then becomes today's short date string, otherwise the column is set to NULL.
        If u.OverrideBlank(item("WriteOff"), 0, "") = 1 Or Not IsDBNull(item("InvoiceLineKey")) Then
          oDateBilled = u.OverrideBlank(item("DateBilled"), Today.ToShortDateString)
        End If

        sSql = "UPDATE tVoucherDetail SET"
        sSql += " WriteOff = @WriteOff"
        sSql += " ,InvoiceLineKey = @InvoiceLineKey"
        sSql += " ,AmountBilled = @AmountBilled"
        sSql += " ,DateBilled = @DateBilled"
        sSql += " WHERE VoucherDetailKey = @VoucherDetailKey"

        d.RemoveParameters(False)
        d.AddParameter("@WriteOff", SqlDbType.TinyInt, 16, u.OverrideBlank(item("WriteOff"), 0, ""), 0, 0)
        ' A DBNull invoice line key stays NULL instead of being turned into 0. IIf evaluates both
        ' branches either way.
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, IIf(IsDBNull(item("InvoiceLineKey")), DBNull.Value, u.OverrideBlank(item("InvoiceLineKey"), 0, "")), 0, 0)
        d.AddParameter("@AmountBilled", SqlDbType.Money, 16, u.OverrideBlank(item("AmountBilled"), 0.0, "", 2), 0, 0)
        d.AddParameter("@DateBilled", oDateBilled, 0, 0)
        ' The update targets the key returned by the procedure, not the key that came in.
        d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, lVoucherDetailKeyReal, 0, 0)
        d.ExecNonQuery(CommandType.Text, sSql, True)
      End If

      ' A project key is collected once per distinct value, keyed by its string form; blank or
      ' zero keys are skipped.
      If lProjectKey > 0 Then
        If Not htProjectKeys.Contains(lProjectKey.ToString) Then
          htProjectKeys.Add(lProjectKey.ToString, lProjectKey)
        End If
      End If

      ' Only lines not drawn from orders or "ers" sources get a DisplayOrder, which defaults to 1
      ' when blank.
      If sRemovedFromList = "lines" Then
        sSql = "UPDATE tVoucherDetail SET DisplayOrder = @DisplayOrder"
        sSql += " WHERE VoucherDetailKey = @VoucherDetailKey"
        d.RemoveParameters(False)
        d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(item("DisplayOrder"), 1, ""), 0, 0)
        d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, lVoucherDetailKeyReal, 0, 0)
        d.ExecNonQuery(CommandType.Text, sSql, True)
      End If

      ' save sales taxes
      Dim dTransactionSalesTaxAmount As Double = 0.0
      ' The transaction tax is normally SalesTaxAmount. Imports instead use the sum of the two
      ' taxes, for example 3.25 + 1.10 = 4.35.
      dTransactionSalesTaxAmount = u.OverrideBlank(item("SalesTaxAmount"), 0.0, "", 2)
      If u.OverrideBlank(item("Import"), False, "") Then
        dTransactionSalesTaxAmount = u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2) + u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)
      End If

      ' Passing the real key attaches the taxes to the stored row.
      saveLineSalesTaxes(lVoucherKey, lVoucherDetailKeyReal, dTransactionSalesTaxAmount,
                         u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2),
                         u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2))

      Return lVoucherDetailKeyReal

    Catch ex As Exception
      ' The exception is recorded twice: once against the line's list with its incoming key, and
      ' once under "row". The method then returns 0. Writes that ran before the exception are not
      ' undone here.
      appendError("Error saving a vendor invoice line: " & ex.Message, sRemovedFromList, lVoucherDetailKey, "")
      appendError("Error saving a vendor invoice line: " & ex.Message, "row", "", "")
    End Try

    Return 0
  End Function

End Class
End Namespace
