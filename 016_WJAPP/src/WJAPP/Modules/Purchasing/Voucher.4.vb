' Saves one vendor invoice detail line, passed in as an ASObject, through the
' sptVoucherDetailUpdate procedure and then runs follow-up updates on the stored row. The line is
' first classified by its source, its fields are bound as parameters, and the procedure's return
' code is either mapped to an error through appendError or taken as the saved detail key. On
' success the project key is recorded in htProjectKeys, display order and custom fields are saved,
' and import runs also copy tax and billing fields. The shared dao object is reused for every
' command, so its parameters are cleared before each one. bImport decides how errors are keyed and
' which follow-up steps run.
#Region "Imports"
Imports System.Web
Imports System.Math
Imports GALTEVIO.Framework
Imports WJAPI
Imports MELVOTRO
Imports MELVOTRO.clsJHTML
Imports MELVOTRO.clsUtility
Imports MELVOTRO.clsSettings
Imports MELVOTRO.clsAccounting
Imports MELVOTRO.clsSecurity
Imports com.TheSilentGroup.Fluorine
Imports Microsoft.VisualBasic
#End Region
Namespace WJAPP.Modules.Purchasing

Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation

#Region "Save"
    ''' <summary>
    ''' Returns the detail key that sptVoucherDetailUpdate reports, or 0 when the procedure returns
    ''' zero or less or when any step throws, so callers can test the result against 0.
    ''' </summary>
    Private Function updateLine(ByVal item As ASObject) As Long
        ' lVoucherDetailKey keeps the incoming key so the outer handler can tie its error to the
        ' original line even when the save never produced a new key.
        Dim sql$ = "", lVoucherKey As Long = 0, lProjectKey As Long = 0, lVoucherDetailKey As Long = 0
        Dim sTable As String = "lines"

        Try
            lVoucherKey = OverrideBlank(item("VoucherKey"), 0, "")
            lProjectKey = OverrideBlank(item("ProjectKey"), 0, "")
            lVoucherDetailKey = OverrideBlank(item("VoucherDetailKey"), 0, "")

            ' sTable is only read later to decide whether the explicit DisplayOrder update runs,
            ' and only when it stays "lines". For example, PurchaseOrderDetailKey 12 with POKind 1
            ' gives "ios", so that update is skipped. A PO line whose POKind is not 0, 1 or 2
            ' keeps "lines".
            If OverrideBlank(item("PurchaseOrderDetailKey"), 0, "") > 0 Then
                Select Case OverrideBlank(item("POKind"), 0, "")
                    Case 0 : sTable = "pos"
                    Case 1 : sTable = "ios"
                    Case 2 : sTable = "bos"
                End Select
            ElseIf OverrideBlank(item("SourceDate"), "").Length > 0 Then
                sTable = "ers"
            ElseIf OverrideBlank(item("ShortDescription"), "") = LABOR_LINE_DESC Then
                sTable = "labor"
            End If

            ' dao is shared with every other command in this class, so leftover parameters from an
            ' earlier call must be dropped before this parameter set is built.
            dao.RemoveParameters(False)

            dao.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("VoucherDetailKey"), 0, ""), 0), 0, 0)

            ' VoucherKey is the only key here passed without the DBValue wrapper used for the
            ' other keys.
            dao.AddParameter("@VoucherKey", SqlDbType.Int, 16, OverrideBlank(item("VoucherKey"), 0, ""), 0, 0)

            dao.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("PurchaseOrderDetailKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClientKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(lProjectKey, 0), 0, 0)

            dao.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("TaskKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ItemKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClassKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@ShortDescription", DBValue(OverrideBlank(item("ShortDescription"))), 0, 0)

            dao.AddParameterDec("@Quantity", DBValue(OverrideBlank(item("Quantity"), 0.0, "", 4)))

            dao.AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitCost"), 0.0, "", 4)), 0, 0)

            dao.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBValue(OverrideBlank(item("UnitDescription"))), 0, 0)

            dao.AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("TotalCost"), 0.0, "", 2)), 0, 0)

            dao.AddParameter("@UnitRate", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitRate"), 0.0, "", 4)), 0, 0)

            dao.AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Billable"), 0, "")), 0, 0)

            dao.AddParameterDec("@Markup", DBValue(OverrideBlank(item("Markup"), 0.0, "", 4)))

            dao.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("BillableCost"), 0.0, "", 2)), 0, 0)

            dao.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ExpenseAccountKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Taxable"), 0, "")), 0, 0)

            dao.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Taxable2"), 0, "")), 0, 0)

            dao.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("LastVoucher"), 0, "")), 0, 0)

            dao.AddParameter("@OfficeKey", DBValue(OverrideBlank(item("OfficeKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@DepartmentKey", DBValue(OverrideBlank(item("DepartmentKey"), 0, ""), 0), 0, 0)

            dao.AddParameter("@TargetGLCompanyKey", DBValue(OverrideBlank(item("TargetGLCompanyKey"), 0, ""), 0), 0, 0)

            ' ProjectRollup is always sent as 0, whatever the item holds.
            dao.AddParameter("@ProjectRollup", SqlDbType.TinyInt, 16, 0, 0, 0)

            dao.AddParameterDec("@Commission", DBValue(OverrideBlank(item("Commission"), 0.0, "", 4)))

            dao.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(item("GrossAmount"), 0.0, "", 2)), 0, 0)

            ' proforma
            dao.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(item("PCurrencyID"), "")), 0, 0)
            ' Both exchange rates fall back to 1.0 rather than 0 and are sent as decimals with
            ' precision 24 and scale 7, without the DBValue wrapper.
            dao.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
            dao.AddParameter("@PTotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("PTotalCost"), 0.0, "", 2)), 0, 0)
            'gl company exchangerate
            dao.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item("GLCExchangeRate"), 1.0, "", 6), 24, 7)

            dao.ExecNonQuery("sptVoucherDetailUpdate")
            ' A positive return is handled after this block. Codes -1 to -6 are reported with the
            ' bare code as the message, and any other non-positive code gets a readable message.
            ' Import rows are keyed by ChildGridKey and other rows by VoucherDetailKey.
            Select Case dao.ReturnValue
                Case Is > 0

                Case -1
                    If bImport Then appendError("-1", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-1", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case -2
                    If bImport Then appendError("-2", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-2", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case -3
                    If bImport Then appendError("-3", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-3", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case -4
                    If bImport Then appendError("-4", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-4", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case -5
                    If bImport Then appendError("-5", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-5", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case -6
                    If bImport Then appendError("-6", "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail") Else appendError("-6", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")

                Case Else
                    If bImport Then
                        appendError("Error saving a vendor invoice line: error " & dao.ReturnValue, "row", OverrideBlank(item("ChildGridKey"), ""), "voucherUpdateDetail")
                    Else
                        appendError("Error saving a vendor invoice line: error " & dao.ReturnValue, "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherUpdateDetail")
                    End If
            End Select

            ' Testing ReturnValue again here means every error branch above falls through to the
            ' final Return 0L.
            If dao.ReturnValue > 0 Then
                Dim lNewVoucherDetailKey As Long = dao.ReturnValue

                If lProjectKey > 0 Then
                    ' The key is checked first, so a project shared by several lines is stored
                    ' once. The table persists across calls and gathers every project touched by
                    ' the saved lines.
                    If Not htProjectKeys.Contains(lProjectKey.ToString) Then htProjectKeys.Add(lProjectKey.ToString, lProjectKey)
                End If

                ' Only manually entered lines take the client's DisplayOrder, defaulting to 1.
                ' Imported lines get DisplayOrder from LineNumber further down instead.
                If (bImport = False And sTable = "lines") Then
                    dao.RemoveParameters(False)
                    dao.AddParameter("@displayOrder", OverrideBlank(item("DisplayOrder"), 1, ""), 0, 0)
                    dao.AddParameter("@voucherDetailKey", lNewVoucherDetailKey, 0, 0)
                    sql = "UPDATE tVoucherDetail SET DisplayOrder = @displayOrder"
                    sql &= " WHERE VoucherDetailKey = @voucherDetailKey"
                    dao.ExecNonQuery(CommandType.Text, sql, True) 'Get the DisplayOrder into the database
                End If

                'Custom Fields
                If item("CF") IsNot Nothing Then
                    Dim oCF As New CFManager
                    oCF.DAL = dao
                    ' Custom fields are saved only when validate returns True. The line itself
                    ' stays saved either way and its key is still returned.
                    If oCF.validate(item("CF"), False) Then
                        oCF.save(item("CF"), "VI_Detail", lNewVoucherDetailKey, userKey)
                    End If
                End If

                'Invoice stuff
                If bImport Then
                    ' "NULL" is a text marker that becomes DBNull when @dateBilled is bound. -99
                    ' is replaced as soon as the stored row is read.
                    Dim sDateBilled As String = "NULL"
                    Dim lWriteoffInvoiceLineKey As Long = -99
                    ' A billed date is taken from the item only when the line is a write-off or
                    ' already carries an invoice line key. It defaults to today's short date when
                    ' the item has none.
                    If OverrideBlank(item("WriteOff"), 0, "") = 1 Or (item("InvoiceLineKey") IsNot Nothing AndAlso IsDBNull(item("InvoiceLineKey")) = False) Then
                        sDateBilled = OverrideBlank(item("DateBilled"), Me.Today.ToShortDateString)
                    End If
                    dao.RemoveParameters(False)
                    dao.AddParameter("@voucherDetailKey", lNewVoucherDetailKey, 0, 0)

                    sql = "SELECT InvoiceLineKey, DateBilled from tVoucherDetail"
                    sql &= " WHERE VoucherDetailKey = @voucherDetailKey"
                    Dim dr As DataRow
                    ' The stored row is read back after the save, so values already in the
                    ' database take priority over the item's.
                    dr = dao.ExecuteDataRow(CommandType.Text, sql)

                    If dao.Populated Then
                        ' A null stored InvoiceLineKey becomes 0 here, which still passes the
                        ' later check against the stored value.
                        lWriteoffInvoiceLineKey = OverrideNull(dr("InvoiceLineKey"), 0)
                        If Not IsDBNull(dr("DateBilled")) Then
                            ' A stored DateBilled replaces any date taken from the item and is
                            ' converted with ToLocalDate before being written back.
                            sDateBilled = ToLocalDate(OverrideNull(dr("DateBilled"), ""), -1)
                        End If
                    End If

                    ' The combined tax is the sum of both rounded parts. For example, 1.25 plus
                    ' 0.50 gives 1.75, while the two parts are also stored separately.
                    Dim dSalesTaxAmount As Double = OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2) + OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)
                    Dim dSalesTax1Amount As Double = OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)
                    Dim dSalesTax2Amount As Double = OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)

                    dao.RemoveParameters(False)
                    dao.AddParameter("@dSalesTaxAmount", dSalesTaxAmount, 0, 0)

                    dao.AddParameter("@dSalesTax1Amount", dSalesTax1Amount, 0, 0)

                    dao.AddParameter("@dSalesTax2Amount", dSalesTax2Amount, 0, 0)

                    dao.AddParameter("@voucherDetailKey", lNewVoucherDetailKey, 0, 0)

                    ' Any failure in these follow-up updates is passed to the handler below, and 0
                    ' is returned.
                    Try
                        ' Imported lines take their display order from their own LineNumber in the
                        ' same statement that writes the three tax amounts.
                        sql = "UPDATE tVoucherDetail SET"
                        sql &= " DisplayOrder = LineNumber "
                        sql &= " ,SalesTaxAmount = @dSalesTaxAmount"
                        sql &= " ,SalesTax1Amount = @dSalesTax1Amount"
                        sql &= " ,SalesTax2Amount = @dSalesTax2Amount"
                        sql &= " WHERE VoucherDetailKey = @voucherDetailKey"
                        dao.ExecNonQuery(CommandType.Text, sql, True)

                        ' Parameters are cleared again because the write-off update reuses
                        ' @voucherDetailKey and would otherwise collide with the tax parameters.
                        dao.RemoveParameters(False)
                        dao.AddParameter("@writeOff", OverrideBlank(item("WriteOff"), 0, ""), 0, 0)

                        ' A blank or null stored key reads as -1 and is written as DBNull, while 0
                        ' or a positive key is written back as read. Because of the WHERE clause
                        ' below, only rows whose key is null or 0 are changed.
                        If OverrideBlank(dr("InvoiceLineKey"), -1, "") >= 0 Then
                            dao.AddParameter("@invoiceLineKey", lWriteoffInvoiceLineKey, 0, 0)
                        Else
                            dao.AddParameter("@invoiceLineKey", DBNull.Value, 0, 0)
                        End If
                        dao.AddParameter("@amountBilled", OverrideBlank(item("AmountBilled"), 0.0, "", 2), 0, 0)
                        ' The "NULL" marker becomes a database null, and any other text is passed
                        ' as the billed date.
                        dao.AddParameter("@dateBilled", IIf(sDateBilled = "NULL", DBNull.Value, sDateBilled), 0, 0)

                        dao.AddParameter("@voucherDetailKey", lNewVoucherDetailKey, 0, 0)

                        sql = "UPDATE tVoucherDetail Set"
                        sql &= " WriteOff = @writeOff"
                        sql &= " ,InvoiceLineKey = @invoiceLineKey"
                        sql &= " ,AmountBilled = @amountBilled"
                        sql &= " ,DateBilled = @dateBilled"
                        sql &= " WHERE VoucherDetailKey = @voucherDetailKey"
                        sql &= " And isnull(InvoiceLineKey, 0) = 0 "
                        'Write off line should be skipped if the line is billed already.
                        dao.ExecNonQuery(CommandType.Text, sql, True)
                    Catch ex As Exception
                        ' Rethrowing sends the failure to the outer handler, which records it
                        ' against the line.
                        Throw
                    End Try

                End If
                Return lNewVoucherDetailKey
            End If
        Catch ex As Exception
            ' Two errors are appended: one tied to the "lines" grid with the original detail key,
            ' and one general row error with an empty key.
            appendError("Error saving a vendor invoice line: " & ex.Message, "lines", lVoucherDetailKey, "")
            appendError("Error saving a vendor invoice line: " & ex.Message, "row", "", "")
        End Try
        ' Reached after any non-positive procedure code or any caught exception, so 0 always means
        ' the line was not fully saved.
        Return 0L
    End Function
#End Region

End Class

End Namespace
