' Server-side request handlers for one part of the purchasing voucher screen: loading and
' attaching open purchase-order lines, attaching labor time entries, reading prepayments, and
' working out how much of each voucher line can be billed. Each public handler calls initRequest
' first and returns the prepared response at once if that fails. It then reads its inputs from
' parms, runs stored procedures or SQL, and collects results with addTable or data.Add before
' returning setResponse(). Two routines stage rows in a session temporary table and then run a
' statement or procedure that needs those rows, so they keep the connection open until that step
' has run.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Returns the amount still billable for one order line, rounded to two places. It first copies
    ''' the row into calcItem under one set of keys, so the rules below work on both row shapes.
    ''' isOpen False reads a voucher detail row with PO-prefixed totals. isOpen True reads an
    ''' open-order row, where OpenQuantity and OpenNet give this line's share, CloseLine stands in
    ''' for LastVoucher, and the order's own TotalCost and AmountBilled become the PO totals.
    ''' </summary>
    Private Function orderCalcAmountToBill(ByVal item As DataRow, ByVal isOpen As Boolean) As Double
        Dim billAmount As Double = 0.0
        Dim calcItem As New ASObject
        If Not isOpen Then
            Dim qty As Double = u.OverrideNull(item("Quantity"), 0.0, 4)
            calcItem("Quantity") = u.OverrideNull(item("Quantity"), 0.0, 4)
            calcItem("UnitCost") = u.OverrideNull(item("UnitCost"), 0.0, 4)
            calcItem("TotalCost") = u.OverrideNull(item("TotalCost"), 0.0, 2) 'extra rounded
            calcItem("PTotalCost") = u.OverrideNull(item("PTotalCost"), 0.0, 2) 'extra rounded
            calcItem("Markup") = u.OverrideNull(item("Markup"), 0.0, 4)
            calcItem("UnitRate") = u.OverrideNull(item("UnitRate"), 0.0, 4)
            calcItem("PGrossAmount") = u.OverrideNull(item("PGrossAmount"), 0.0, 2) 'extra rounded
            calcItem("LastVoucher") = u.OverrideNull(item("LastVoucher"), 0)
            calcItem("POTotalCost") = u.OverrideNull(item("POTotalCost"), 0.0, 2) 'extra rounded
            calcItem("POAmountBilled") = u.OverrideNull(item("POAmountBilled"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedTotalCost") = u.OverrideNull(item("POOtherAppliedCost"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedPTotalCost") = u.OverrideNull(item("POOtherAppliedPTotalCost"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedBillableCost") = u.OverrideNull(item("POOtherAppliedBillableCost"), 0.0, 2)
            calcItem("BillAt") = u.OverrideNull(item("BillAt"), 0)
        Else
            calcItem("Quantity") = u.OverrideNull(item("OpenQuantity"), 0.0, 4)
            calcItem("UnitCost") = u.OverrideNull(item("UnitCost"), 0.0, 4)
            calcItem("TotalCost") = u.OverrideNull(item("OpenNet"), 0.0, 2) 'extra rounded
            calcItem("PTotalCost") = u.OverrideNull(item("PTotalCost"), 0.0, 2) 'extra rounded
            calcItem("Markup") = u.OverrideNull(item("Markup"), 0.0, 4)
            calcItem("UnitRate") = u.OverrideNull(item("UnitRate"), 0.0, 4)
            calcItem("PGrossAmount") = u.OverrideNull(item("PGrossAmount"), 0.0, 2) 'extra rounded
            calcItem("LastVoucher") = u.OverrideNull(item("CloseLine"), 0)
            calcItem("POTotalCost") = u.OverrideNull(item("TotalCost"), 0.0, 2) 'extra rounded
            calcItem("POAmountBilled") = u.OverrideNull(item("AmountBilled"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedTotalCost") = u.OverrideNull(item("AppliedCost"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedPTotalCost") = u.OverrideNull(item("AppliedPTotalCost"), 0.0, 2) 'extra rounded
            calcItem("POOtherAppliedBillableCost") = u.OverrideNull(item("AppliedBillableCost"), 0.0, 2) 'extra rounded
            calcItem("BillAt") = u.OverrideNull(item("BillAt"), 0)
        End If

        Dim ignoreAppliedCost As Boolean = False

        ' If nothing has been billed on the order yet, the amount comes only from this line,
        ' chosen by BillAt. A BillAt value other than 0, 1 or 2 leaves the amount at zero.
        If calcItem("POAmountBilled") = 0 Then
            Select Case calcItem("BillAt")
                Case 0
                    'billable cost
                    billAmount = calcItem("PGrossAmount")
                Case 1
                    'total cost
                    billAmount = calcItem("PTotalCost")
                Case 2
                    'margin
                    billAmount = calcItem("PGrossAmount") - calcItem("PTotalCost")
            End Select
        Else
            ' Once some billing exists, the line bills anything only when it closes the order
            ' (LastVoucher = 1) or when costs applied so far overrun the order cost. Otherwise it
            ' returns zero.
            If calcItem("LastVoucher") = 1 Then
                ignoreAppliedCost = True
            End If

            ' Compares magnitudes so credit lines with negative costs follow the same rule. For
            ' example, this line's TotalCost of 250 plus 300 already applied gives 550, which is
            ' more than a POTotalCost of 500, so the flag is set.
            Dim roundedPOLineCost As Double = u.Round(Math.Abs(calcItem("TotalCost") + calcItem("POOtherAppliedTotalCost")), 2) 'extra rounded
            Dim roundedOPOLineCost As Double = u.Round(Math.Abs(calcItem("POTotalCost")), 2) 'extra rounded

            If roundedPOLineCost > roundedOPOLineCost Then
                ignoreAppliedCost = True
            End If

            ' Adds everything applied so far to this line's amount and subtracts what the order
            ' has already billed. With BillAt 1, applied PTotalCost 300 plus this line's 250, less
            ' 100 already billed, gives 450.
            If (ignoreAppliedCost) Then
                Select Case calcItem("BillAt")
                    Case 0
                        'billable cost
                        billAmount = calcItem("POOtherAppliedBillableCost") + calcItem("PGrossAmount") - calcItem("POAmountBilled")
                    Case 1
                        'total cost
                        billAmount = calcItem("POOtherAppliedPTotalCost") + calcItem("PTotalCost") - calcItem("POAmountBilled")
                    Case 2
                        'margin
                        billAmount = calcItem("POOtherAppliedBillableCost") - calcItem("POOtherAppliedPTotalCost") + calcItem("PGrossAmount") - calcItem("PTotalCost") - calcItem("POAmountBilled")
                End Select
            Else
                billAmount = 0
            End If

        End If
        billAmount = u.OverrideBlank(billAmount, 0.0, "", 2)
        Return billAmount
    End Function

    ''' <summary>
    ''' Recomputes BillableCost for every line of a voucher. Each line's amount comes from
    ''' orderCalcAmountToBill and is stored in a temporary table, and then one joined UPDATE writes
    ''' those amounts into tVoucherDetail.
    ''' </summary>
    Private Sub orderCalcAmountoBillOnApplied(ByVal voucherKey As Long)
        Try
            Dim item As DataRow
            Dim rs As DataTable
            Dim sql As String
            Dim billableCost As Double
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            rs = d.ExecuteDataTable("sptVoucherDetailGetList")
            ' #billablecost is a session-scoped SQL Server temporary table. The connection must
            ' stay open so that the CREATE, the inserts and the UPDATE all run in the same
            ' session.
            d.AutoCloseConnection = False
            sql = "create table #billablecost (VoucherDetailKey int null, BillableCost money null)"
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)
            For Each item In rs.Rows
                ' Labor lines get no row in #billablecost, so the join in the UPDATE leaves their
                ' BillableCost unchanged.
                If u.OverrideNull(item("ShortDescription"), "") <> LABOR_LINE_DESC Then
                    billableCost = orderCalcAmountToBill(item, False)
                    d.RemoveParameters(False)
                    d.AddParameter("@voucherDetailKey", u.OverrideNull(item("VoucherDetailKey")), 0, 0)
                    d.AddParameter("@billableCost", billableCost, 0, 0)
                    sql = "insert #billablecost(VoucherDetailKey, BillableCost) "
                    sql &= " values ( @voucherDetailKey, @billableCost)"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                End If
            Next
            d.RemoveParameters(False)
            d.AddParameter("@voucherKey", voucherKey, 0, 0)
            sql = "update tVoucherDetail "
            sql &= " set tVoucherDetail.BillableCost = b.BillableCost "
            sql &= " from #billablecost b "
            sql &= " where tVoucherDetail.VoucherKey = @voucherKey"
            sql &= " and tVoucherDetail.VoucherDetailKey = b.VoucherDetailKey "
            d.ExecNonQuery(CommandType.Text, sql, True)
            d.AutoCloseConnection = True
        Catch ex As Exception
            ' Any failure in the load, the inserts or the update is reported as a single row error
            ' rather than thrown. AutoCloseConnection is reset after the Try block whichever way
            ' it ends.
            appendError("The invoice could not be updated, billable cost update failed", "row", "", "")

        End Try
        d.AutoCloseConnection = True
    End Sub

    ''' <summary>
    ''' Returns the open purchase-order lines that match the dialog's filters, together with the
    ''' setup package on the first load. The caller needs the purch_editvoucher right.
    ''' </summary>
    Public Function loadOpenOrders(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        If hasRight("purch_editvoucher", True) = False Then Return setResponseAccessDenied()

        Dim defaultMaskSections As String = ""
        Dim defaultSearchText As String = ""
        Dim exportFieldNames As String = "FirstMonth"
        exportFieldNames &= ",DefaultExpenseAccountKey,DefaultExpenseAccountNumber,DefaultExpenseAccountName,DefaultExpenseAccountFromItem"
        ' packageSetup runs only when the client has not yet loaded the screen, so later searches
        ' return just the filtered table.
        If loaded("loaded") = False Then
            packageSetup(data, defaultMaskSections, defaultSearchText, exportFieldNames, "voucherAddOrders", "")
        End If
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
        Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
        Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0, "")
        Dim purchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
        Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
        Dim startDate As String = u.OverrideBlank(parms("StartDate"), "")
        Dim endDate As String = u.OverrideBlank(parms("EndDate"), "")
        ' POKind defaults to -1 rather than 0 when absent. The other keys default to 0 and the
        ' text filters to an empty string.
        Dim poKind As Long = u.OverrideBlank(parms("POKind"), -1, "")
        Dim projectNumber As String = u.OverrideBlank(parms("ProjectNumber"), "")

        addTable(getOpenOrders(vendorKey, glCompanyKey, currencyID, purchaseOrderNumber, startDate, endDate, poKind, projectNumber, voucherKey), "openOrders", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds the chosen open-order lines to a voucher, then returns the refreshed lines, taxes and
    ''' header so the client shows the recalculated state.
    ''' </summary>
    Public Function saveOpenOrders(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim header As ASObject = parms("voucher")
        Dim voucherKey As Long = u.OverrideBlank(header("VoucherKey"), 0, "")
        Dim openorders As Array = parms("openorders")
        Dim lineTaxes As Array = parms("lineTaxes")
        Dim requireDepartment As Long = u.OverrideBlank(parms("RequireDepartment"), 0, "")
        Dim requireOffice As Long = u.OverrideBlank(parms("RequireOffice"), 0, "")

        Dim validLineTaxes As Boolean = True
        ' validLineTaxes is True only when the client sent no line taxes. Its value is passed to
        ' updateTaxes for every inserted line.
        If lineTaxes.Length > 0 Then validLineTaxes = False

        For Each line As ASObject In openorders
            Dim departmentKey As Long = u.OverrideBlank(line("DepartmentKey"), 0, "")
            Dim officeKey As Long = u.OverrideBlank(line("OfficeKey"), 0, "")
            ' A line that lacks a required department or office is skipped, while the loop still
            ' inserts the other lines. Only the first failure is recorded because of the
            ' errorsExist check. The department rule wins when both are missing.
            If (departmentKey <= 0 And requireDepartment = 1) Then
                If Not errorsExist Then appendError("-20", "row", "", "")
            ElseIf (officeKey <= 0 And requireOffice = 1) Then
                If Not errorsExist Then appendError("-21", "row", "", "")
            Else
                Dim newVoucherDetailKey As Long = insertLine(line)
                ' The new key is written back onto the line before updateTaxes, so any code that
                ' reads the line's VoucherDetailKey sees the inserted key.
                line("VoucherDetailKey") = newVoucherDetailKey
                updateTaxes(newVoucherDetailKey, line, lineTaxes, validLineTaxes)
            End If
        Next


        ' Rollup and reload run even when some lines were rejected, so the response reflects
        ' whatever was actually inserted.
        projectRollup()
        addTable(getDetailData(voucherKey), "lines", "")
        addTable(getOtherTaxes(voucherKey), "taxes", "")
        getHeaderData(voucherKey)

        Return setResponse()
    End Function

    Public Function updateTime(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
        Dim voucherDetailKey As Long = u.OverrideBlank(parms("VoucherDetailKey"), 0, "")
        Dim timeEntry As ASObject = parms("timeentry")
        Dim updateFlag As Integer = u.OverrideBlank(parms("UpdateFlag"), 0, "")
        Dim vendorCostRate As Double = u.OverrideBlank(timeEntry("VendorCostRate"), 0.0, "", 4)
        Dim timeKey As String = u.OverrideBlank(timeEntry("TimeKey"), "")
        d.RemoveParameters(False)
        d.AddParameter("@VoucherKey", voucherKey, 0, 0)
        d.AddParameter("@VoucherDetailKey", voucherDetailKey, 0, 0)
        d.AddParameter("@TimeKey", timeKey, 0, 0)
        d.AddParameter("@VendorCostRate", vendorCostRate, 0, 0)
        d.AddParameter("@Update", updateFlag, 0, 0)
        d.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherUpdateTime", True)
        d.RemoveParameters(False)
        d.AddParameter("@voucherDetailKey", voucherDetailKey, 0, 0)
        ' The read-back uses NOLOCK, so it does not wait on locks held by other sessions.
        Dim sql As String = "select UnitCost,TotalCost, PTotalCost, SalesTaxAmount, SalesTax1Amount, SalesTax2Amount from tVoucherDetail (nolock) where VoucherDetailKey = @voucherDetailKey"
        Dim drVoucherDetail As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
        data.Add("voucherdetail", u.getASObjectFromDataRow(drVoucherDetail, False))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Attaches a batch of time entries to a voucher. Each entry's hours, cost rate and TimeKey are
    ''' staged in a #labor temporary table, and then sptVoucherInsertTimes runs for the voucher on
    ''' the same session.
    ''' </summary>
    Public Function addTimes(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
        Dim voucherDetailKey As Long = u.OverrideBlank(parms("VoucherDetailKey"), 0, "")
        Dim timeEntries As Array = parms("timeentries")
        d.AutoCloseConnection = False
        Dim actualHours As Double
        Dim costRate As Double
        Dim timeKey As String
        Dim sql As String
        ' #labor lives only for this connection's session, which is why AutoCloseConnection is
        ' switched off before the table is created.
        sql = "create table #labor ( "
        sql += "TimeKey uniqueidentifier null"
        sql += ", ActualHours decimal(24,4) null "
        sql += ", VendorCostRate money null "
        sql += ")"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            ' If the table cannot be created, no entries are inserted and the handler returns the
            ' error at once.
            appendError("The invoice could not be updated, #labor table creation failed", "row", "", "")
            Return setResponse()
        End Try
        For Each timeEntry As Object In timeEntries
            actualHours = u.OverrideBlank(timeEntry("ActualHours"), 0.0, "", 4)
            costRate = u.OverrideBlank(timeEntry("VendorCostRate"), 0.0, "", 4)
            timeKey = u.OverrideBlank(timeEntry("TimeKey"), "")
            d.RemoveParameters(False)
            d.AddParameter("actualHours", actualHours, 0, 0)
            d.AddParameter("costRate", costRate, 0, 0)
            d.AddParameter("timeKey", timeKey, 0, 0)
            sql = "insert #labor (TimeKey, ActualHours, VendorCostRate) values ( @timeKey, @actualHours, @costRate) "
            d.ExecNonQuery(CommandType.Text, sql, True)
        Next

        d.RemoveParameters(False)
        d.AddParameter("@VoucherKey", voucherKey, 0, 0)
        d.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherInsertTimes", True)
        ' The connection may close from here on, because the temporary-table work is finished.
        d.AutoCloseConnection = True
        ' A caller editing one existing line passes its key and gets back that line's costs and
        ' the voucher's labor list. With no key, only the bare response is returned.
        If (voucherDetailKey > 0) Then
            d.RemoveParameters(False)
            d.AddParameter("@voucherDetailKey", voucherDetailKey, 0, 0)
            sql = "select UnitCost,TotalCost, PTotalCost, SalesTaxAmount, SalesTax1Amount, SalesTax2Amount from tVoucherDetail (nolock) where VoucherDetailKey = @voucherDetailKey"
            Dim drVoucherDetail As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            data.Add("voucherdetail", u.getASObjectFromDataRow(drVoucherDetail, False))

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            addTable(d.ExecuteDataTable("sptTimeGetVoucherDetail"), "labor", "")
        End If
        Return setResponse()
    End Function

    Public Function loadPrepayments(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        If hasRight("purch_editvoucher", True) = False Then Return setResponseAccessDenied()

        d.RemoveParameters(False)
        d.AddParameter("@VoucherKey", u.OverrideBlank(parms("VoucherKey"), 0, ""), 0, 0)
        d.AddParameter("@Restrict", 1, 0, 0)
        addTable(d.ExecuteDataTable("sptVoucherGetPrePayments"), "prepayments", "")

        d.RemoveParameters(False)
        d.AddParameter("@voucherKey", u.OverrideBlank(parms("VoucherKey"), 0, ""), 0, 0)
        Dim sql As String = "select * from tVoucher (nolock) where VoucherKey = @voucherKey"
        Dim voucherRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
        Dim amountOpen As Double
        ' OpenAmount is VoucherTotal minus AmountPaid, for example 1000 - 400 = 600. When the
        ' voucher row is not found, it stays at the Double default of 0.
        If d.Populated Then
            amountOpen = u.OverrideNull(voucherRow("VoucherTotal"), 0.0, 2) - u.OverrideNull(voucherRow("AmountPaid"), 0.0, 2)
        End If
        data.Add("OpenAmount", amountOpen)

        Return setResponse()
    End Function


End Class
End Namespace
