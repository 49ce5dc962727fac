' Saves one credit card line item, read from a Fluorine ASObject, by passing its fields as
' parameters to the sptVoucherDetailUpdate stored procedure. The procedure's return value is
' either the saved detail key or an error code. Errors are reported through appendError, with
' import-style codes and the "voucher" target when bImport is set, and the function then returns
' 0. On success the line's project key is recorded in htProjectKeys. Follow-up text UPDATEs on
' tVoucherDetail then set the display order and, for imports, the tax and billing fields. Every
' command runs on the shared moDBHelper, so each one clears the previous parameters first.
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports GALTEVIO.XMLConversions
Imports WJAPI.SecurityManagement
Imports System.Web.HttpContext
Imports WJAPI


Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Adds or updates credit card line item information.
    ''' </summary>
    ''' <returns>Long - primary key</returns>
    Private Function updateLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
        Dim sSQLInsert As String = ""
        Dim lVoucherKey As Long = 0
        Dim lProjectKey As Long = 0
        Dim lVoucherDetailKey As Long = 0
        ' Starts as "lines" and is narrowed to a source kind below; it is read only at the
        ' DisplayOrder check after a successful save.
        Dim sTable As String = "lines"

        Try
            ' The voucher and detail keys are kept here so the outer Catch can name the failing
            ' line even if parameter building throws.
            lVoucherKey = OverrideBlank(item("VoucherKey"), CLng(0), "")
            lProjectKey = OverrideBlank(item("ProjectKey"), CLng(0), "")
            lVoucherDetailKey = OverrideBlank(item("VoucherDetailKey"), CLng(0), "")

            ' A line tied to a purchase order detail takes priority over a source date or the
            ' labor description. If the key is 5 and POKind is 1, sTable becomes "ios". A POKind
            ' outside 0 to 2 matches no Case and leaves "lines".
            If OverrideBlank(item("PurchaseOrderDetailKey"), CLng(0), "") > 0 Then
                Select Case OverrideBlank(item("POKind"), CLng(0), "")
                    Case 0
                        sTable = "pos"
                    Case 1
                        sTable = "ios"
                    Case 2
                        sTable = "bos"
                End Select
            ElseIf OverrideBlank(item("SourceDate"), "").Length > 0 Then
                sTable = "ers"
            ElseIf OverrideBlank(item("ShortDescription"), "") = LABOR_LINE_DESC Then
                sTable = "labor"
            End If

            With moDBHelper
                ' moDBHelper is reused for every command in this method, so parameters left from
                ' an earlier call must be cleared before the stored procedure's list is built.
                .RemoveParameters(False)
                .AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@VoucherKey", SqlDbType.Int, 16, OverrideBlank(item("VoucherKey"), CLng(0), ""), 0, 0)
                .AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("PurchaseOrderDetailKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClientKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(lProjectKey, 0), 0, 0)
                .AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("TaskKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ItemKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClassKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@ShortDescription", DBValue(OverrideBlank(item("ShortDescription"))), 0, 0)
                ' Quantity, Markup and Commission are rounded to four places and passed through
                ' AddParameterDec; the money fields use two or four places as passed to
                ' OverrideBlank.
                .AddParameterDec("@Quantity", DBValue(OverrideBlank(item("Quantity"), CDbl(0), "", 4)))
                .AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitCost"), CDbl(0), "", 4)), 0, 0)
                .AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBValue(OverrideBlank(item("UnitDescription"))), 0, 0)
                .AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("TotalCost"), CDbl(0), "", 2)), 0, 0)
                .AddParameter("@UnitRate", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitRate"), CDbl(0), "", 4)), 0, 0)
                .AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Billable"), CLng(0), "")), 0, 0)
                .AddParameterDec("@Markup", DBValue(OverrideBlank(item("Markup"), CDbl(0), "", 4)))
                .AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("BillableCost"), CDbl(0), "", 2)), 0, 0)
                .AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ExpenseAccountKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Taxable"), CLng(0), "")), 0, 0)
                .AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("Taxable2"), CLng(0), "")), 0, 0)
                .AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(item("LastVoucher"), CLng(0), "")), 0, 0)
                .AddParameter("@OfficeKey", DBValue(OverrideBlank(item("OfficeKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@DepartmentKey", DBValue(OverrideBlank(item("DepartmentKey"), CLng(0), ""), 0), 0, 0)
                .AddParameter("@TargetGLCompanyKey", DBValue(OverrideBlank(item("TargetGLCompanyKey"), CLng(0), ""), 0), 0, 0)
                ' ProjectRollup is always sent as 0 and is not taken from the item.
                .AddParameter("@ProjectRollup", SqlDbType.TinyInt, 16, 0, 0, 0)
                .AddParameterDec("@Commission", DBValue(OverrideBlank(item("Commission"), CDbl(0), "", 4)))
                .AddParameter(
                            "@GrossAmount", SqlDbType.Money, 16,
                            DBValue(
                                OverrideBlank(
                                    item("GrossAmount"), CDbl(0), "",
                                    2)
                                ), 0, 0
                            )
                .AddParameter(
                            "@PCurrencyID", SqlDbType.VarChar, 10,
                            DBValue(
                                OverrideBlank(
                                    item("PCurrencyID"), ""
                                    )
                                ), 0, 0
                            )
                ' Both exchange rates default to 1 rather than 0 and are rounded to six places;
                ' they are sent as decimals with precision 24 and scale 7 and are not wrapped in
                ' DBValue.
                .AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item("PExchangeRate"), CDbl(1), "", 6), 24, 7)
                .AddParameter(
                            "@PTotalCost", SqlDbType.Money, 16,
                            DBValue(
                                OverrideBlank(
                                    item("PTotalCost"), CDbl(0), "",
                                    2)
                                ), 0, 0
                            )
                .AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item("GLCExchangeRate"), CDbl(1), "", 6), 24, 7)

                ' The procedure's result is read from ReturnValue afterwards: a positive value is
                ' the saved VoucherDetailKey, and zero or a negative value is an error.
                .ExecNonQuery("sptVoucherDetailUpdate")
            End With

            ' Not applies to the whole comparison, so zero falls into the error branch with the
            ' negatives and reaches Case Else.
            If Not moDBHelper.ReturnValue > 0 Then

                ' Each known code is reported as its own string normally, and multiplied by 100
                ' under import, e.g. -3 becomes "-300", with the "voucher" target. After any error
                ' branch, control falls through to Return 0.
                Select Case moDBHelper.ReturnValue
                    Case -1
                        If bImport Then
                            appendError("-100", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-1", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If

                    Case -2
                        If bImport Then
                            appendError("-200", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-2", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If
                    Case -3
                        If bImport Then
                            appendError("-300", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-3", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If
                    Case -4
                        If bImport Then
                            appendError("-400", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-4", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If
                    Case -5
                        If bImport Then
                            appendError("-500", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-5", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If
                    Case -6
                        If bImport Then
                            appendError("-600", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("-6", "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If

                    ' Zero and any code below -6 end up here; the raw value is appended to the
                    ' message text.
                    Case Else
                        If bImport Then
                            appendError("Error saving a vendor invoice line: error " & moDBHelper.ReturnValue, "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucher")
                        Else
                            appendError("Error saving a vendor invoice line: error " & moDBHelper.ReturnValue, "row", OverrideBlank(item("VoucherDetailKey"), CLng(0), ""), "voucherUpdateDetail")
                        End If

                End Select

            Else
                ' This is the key the procedure returned; it is used for every follow-up UPDATE
                ' and is what the caller receives.
                Dim lNewVoucherDetailKey As Long = moDBHelper.ReturnValue

                ' The key is stored as a string so that a project shared by several lines is added
                ' only once; the Contains check keeps Add from being called with an existing key.
                If lProjectKey > 0 Then
                    If Not htProjectKeys.Contains(lProjectKey.ToString()) Then
                        htProjectKeys.Add(lProjectKey.ToString(), lProjectKey)
                    End If
                End If
                ' Only interactive saves of plain lines, with no purchase order, source date or
                ' labor match, get their DisplayOrder from the item, defaulting to 1. Imports set
                ' it from LineNumber below instead.
                If Not bImport And sTable = "lines" Then
                    sSQLInsert = "UPDATE tVoucherDetail SET DisplayOrder = " & OverrideBlank(item("DisplayOrder"), CLng(1), "")
                    sSQLInsert = sSQLInsert & " WHERE VoucherDetailKey = " & CStr(lNewVoucherDetailKey)
                    With moDBHelper

                        .RemoveParameters(False)
                        .ExecNonQuery(CommandType.Text, sSQLInsert, True)
                    End With
                End If

                ' do a secondary update for the import
                If bImport Then

                    ' Stays the literal NULL unless the line counts as billed, in which case the
                    ' @DateBilled parameter is bound into the SQL text.
                    Dim sDateBilled As String = "NULL"
                    Dim nSalesTaxAmount As Double
                    Dim nSalesTax1Amount As Double
                    Dim nSalesTax2Amount As Double

                    ' is a full invoice create; set the dates
                    If OverrideBlank(item("WriteOff"), CLng(0), "") = 1 Or Not IsNothing(item("InvoiceLineKey")) Then
                        sDateBilled = "@DateBilled"
                    End If
                    ' The total is the sum of the two rounded parts. Taxes of 1.254 and 0.75 give
                    ' 1.25 + 0.75 = 2.00.
                    nSalesTaxAmount = OverrideBlank(item("SalesTax1Amount"), CDbl(0), "", 2) + OverrideBlank(item("SalesTax2Amount"), CDbl(0), "", 2)
                    nSalesTax1Amount = OverrideBlank(item("SalesTax1Amount"), CDbl(0), "", 2)
                    nSalesTax2Amount = OverrideBlank(item("SalesTax2Amount"), CDbl(0), "", 2)

                    ' Errors in these secondary updates add an error entry. The line stays saved
                    ' and its key is still returned.
                    Try
                        ' This first UPDATE runs unconditionally for the new key and aligns
                        ' DisplayOrder with LineNumber as stored in the table.
                        sSQLInsert = "UPDATE tVoucherDetail SET"
                        sSQLInsert &= " DisplayOrder = LineNumber "
                        sSQLInsert = sSQLInsert & " ,SalesTaxAmount = " & CStr(nSalesTaxAmount)
                        sSQLInsert = sSQLInsert & " ,SalesTax1Amount = " & CStr(nSalesTax1Amount)
                        sSQLInsert = sSQLInsert & " ,SalesTax2Amount = " & CStr(nSalesTax2Amount)
                        sSQLInsert = sSQLInsert & " WHERE VoucherDetailKey = " & CStr(lNewVoucherDetailKey)

                        With moDBHelper

                            .RemoveParameters(False)
                            .ExecNonQuery(CommandType.Text, sSQLInsert, True)
                        End With

                        sSQLInsert = "UPDATE tVoucherDetail SET"
                        sSQLInsert = sSQLInsert & " WriteOff = " & OverrideBlank(item("WriteOff"), CLng(0), "")
                        ' InvoiceLineKey is written as NULL when the item has no such member;
                        ' otherwise its value defaults to 0 when blank.
                        sSQLInsert &= " ,InvoiceLineKey = " & IIf(IsNothing(item("InvoiceLineKey")), "NULL", OverrideBlank(item("InvoiceLineKey"), CLng(0), ""))
                        sSQLInsert = sSQLInsert & " ,AmountBilled = " & OverrideBlank(item("AmountBilled"), CDbl(0), "", 2)
                        sSQLInsert = sSQLInsert & " ,DateBilled = " & sDateBilled
                        sSQLInsert = sSQLInsert & " WHERE VoucherDetailKey = " & CStr(lNewVoucherDetailKey)
                        ' This filter means the billing fields are written only while the row has
                        ' no invoice line link yet, so a link already stored is not overwritten.
                        sSQLInsert &= " AND isnull(InvoiceLineKey, 0) = 0 "

                        With moDBHelper

                            .RemoveParameters(False)
                            ' The parameter is added only when the SQL text references it. Its
                            ' value defaults to today's short date string when the item has no
                            ' DateBilled.
                            If sDateBilled <> "NULL" Then
                                .AddParameter("@DateBilled", OverrideBlank(item("DateBilled"), Today.ToShortDateString()), 0, 0)
                            End If

                            .ExecNonQuery(CommandType.Text, sSQLInsert, True)
                        End With

                    Catch ex As Exception
                        ' A failure here is recorded against the new key, but the outer Try is not
                        ' reached, so the saved key is still returned.
                        appendError("Error saving a vendor invoice line: " & ex.Message, "row", CStr(lNewVoucherDetailKey), "voucher")
                    End Try

                End If

                Return lNewVoucherDetailKey
            End If
        Catch ex As Exception
            ' Any failure before or during the stored procedure call is recorded twice: once
            ' against the incoming detail key under "lines", and once as a general row error. The
            ' function then returns 0.
            appendError("Error saving a vendor invoice line: " & ex.Message, "lines", CStr(lVoucherDetailKey), "")
            appendError("Error saving a vendor invoice line: " & ex.Message, "row", "", "")
        End Try
        ' Zero tells the caller that no line was saved, whether through a returned error code or
        ' an exception.
        Return 0
    End Function

End Class

End Namespace
