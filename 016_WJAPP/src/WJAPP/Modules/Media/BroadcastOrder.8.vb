' Handles remote requests that update or delete a single line of a broadcast purchase order. Each
' public entry point first calls initRequest, then checkAccess on the order, then
' detailBelongsToOrder, before touching the database through d. updateDetail reads the line's old
' values, runs the update procedure, saves custom fields and taxes, and then passes the old row to
' logChanges, which compares it with the saved row. It also attaches budget warnings to the
' response. deleteDetail runs the delete procedure and sends back the order's remaining lines.
' Procedure failures are added to the response through appendError instead of being thrown.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpServerUtility
Imports GALTEVIO.Globalization
Imports GALTEVIO.Framework


Namespace WJAPP.Modules.Media

Partial Public Class BroadcastOrder
    Inherits RemoteObjectHandler
    Implements IValidation


    '*******************************
    'UpdateDetail
    '*******************************
    Public Function updateDetail(ByVal request As ASObject) As ASObject
        ' When initRequest fails, response is returned as it stands, with no database work done.
        If initRequest(request) = False Then Return response

        Dim dataItem As ASObject = parms("dataItem")
        ' pok and poKey (below) read the same field; a blank key becomes 0.
        Dim pok As Long = u.OverrideBlank(dataItem("PurchaseOrderKey"), 0, "")
        Dim taxes As Array = parms("lineTaxes")
        ' LockDetail is passed unchanged to the procedure as @NoFinancialUpdate; blank becomes 0.
        Dim noFinancialUpdate As Long = u.OverrideBlank(parms("LockDetail"), 0, "")
        ' Access is checked against the order key that the client sent, so the ownership check on
        ' the next lines is what ties the line to that order.
        If checkAccess("tPurchaseOrder", pok, "media_editbc") = False Then Return setResponseAccessDenied()

        Dim podKey As Long = u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")
        Dim poKey As Long = u.OverrideBlank(dataItem("PurchaseOrderKey"), 0, "")
        ' Only an existing line stored under a different order is rejected. For example, a line
        ' with key 55 saved under order 10, sent with order 12, is denied. New lines (key 0) are
        ' allowed through.
        If detailBelongsToOrder(podKey, pok) = False Then Return setResponseAccessDenied()
        Dim bLog As Boolean = False

        Dim sSQL As String
        ' The old values are read before the update so logChanges can compare them. The column
        ' list must match the one logChanges queries.
        sSQL = "Select pod.Quantity, pod.UnitCost, pod.Markup, pod.DetailOrderDate "
        sSQL &= " , pod.LineNumber, pod.AdjustmentNumber, pod.ProjectKey, po.PurchaseOrderNumber "
        sSQL &= " from tPurchaseOrderDetail pod (nolock) "
        sSQL &= " inner join tPurchaseOrder po (nolock) On pod.PurchaseOrderKey = po.PurchaseOrderKey"
        sSQL &= " where pod.PurchaseOrderDetailKey = " & podKey
        d.RemoveParameters()
        Dim rOldRow As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)
        ' A new line has no row yet, so nothing is logged for it.
        If d.Populated Then bLog = True

        Try
            ' d is shared across calls, so parameters from the earlier select are cleared before
            ' the procedure's list is built.
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", u.DBValue(dataItem("PurchaseOrderDetailKey")))
            d.AddParameter("@PurchaseOrderKey", u.DBValue(dataItem("PurchaseOrderKey")))
            d.AddParameter("@LineNumber", u.DBValue(dataItem("LineNumber"), 0))
            d.AddParameter("@AdjustmentNumber", u.OverrideBlank(dataItem("AdjustmentNumber"), 0, ""))
            d.AddParameter("@ProjectKey", u.DBValue(dataItem("ProjectKey"), 0))
            d.AddParameter("@TaskKey", u.DBValue(dataItem("TaskKey"), 0))
            d.AddParameter("@ItemKey", u.DBValue(dataItem("ItemKey"), 0))
            d.AddParameter("@ClassKey", u.DBValue(dataItem("ClassKey"), 0))
            d.AddParameter("@ShortDescription", u.DBValue(dataItem("ShortDescription")))
            d.AddParameter("@Quantity", u.OverrideBlank(dataItem("Quantity"), 0, "", 4))
            d.AddParameter("@UnitCost", u.OverrideBlank(dataItem("UnitCost"), 0, "", 4))
            d.AddParameter("@UnitDescription", u.DBValue(dataItem("UnitDescription")))
            d.AddParameter("@TotalCost", u.OverrideBlank(dataItem("TotalCost"), 0, "", 2))
            d.AddParameter("@UnitRate", u.OverrideBlank(dataItem("UnitRate"), 0, "", 4))
            d.AddParameter("@Billable", u.OverrideBlank(dataItem("Billable"), 0, ""))
            d.AddParameter("@Markup", u.DBValue(dataItem("Markup")))
            d.AddParameter("@BillableCost", u.OverrideBlank(dataItem("BillableCost"), 0, "", 4))
            d.AddParameter("@LongDescription", u.DBValue(dataItem("LongDescription")))
            d.AddParameter("@CustomFieldKey", u.DBValue(dataItem("CustomFieldKey")))
            d.AddParameter("@DetailOrderDate", u.DBValue(dataItem("DetailOrderDate")))
            d.AddParameter("@DetailOrderEndDate", u.DBValue(dataItem("DetailOrderEndDate")))
            d.AddParameter("@UserDate1", u.DBValue(dataItem("UserDate1")))
            d.AddParameter("@UserDate2", u.DBValue(dataItem("UserDate2")))
            d.AddParameter("@UserDate3", u.DBValue(dataItem("UserDate3")))
            d.AddParameter("@UserDate4", u.DBValue(dataItem("UserDate4")))
            d.AddParameter("@UserDate5", u.DBValue(dataItem("UserDate5")))
            d.AddParameter("@UserDate6", u.DBValue(dataItem("UserDate6")))
            d.AddParameter("@OrderDays", u.DBValue(dataItem("OrderDays")))
            d.AddParameter("@OrderTime", u.DBValue(dataItem("OrderTime")))
            d.AddParameter("@OrderLength", u.DBValue(dataItem("OrderLength")))
            d.AddParameter("@Taxable", u.OverrideBlank(dataItem("Taxable"), 0, ""))
            d.AddParameter("@Taxable2", u.OverrideBlank(dataItem("Taxable2"), 0, ""))
            d.AddParameter("@OfficeKey", u.DBValue(dataItem("OfficeKey"), 0))
            d.AddParameter("@DepartmentKey", u.DBValue(dataItem("DepartmentKey"), 0))
            d.AddParameter("@Quantity1", u.DBValue(u.OverrideBlank(dataItem("Quantity1"), 0, "", 2)))
            d.AddParameter("@Quantity2", u.DBValue(u.OverrideBlank(dataItem("Quantity2"), 0, "", 2)))
            d.AddParameter("@LineType", u.DBValue(dataItem("LineType")))
            d.AddParameter("@MediaPremiumKey", u.DBValue(dataItem("MediaPremiumKey"), 0))
            d.AddParameter("@PremiumAmountType", u.DBValue(dataItem("PremiumAmountType")))
            d.AddParameter("@PremiumPct", u.DBValue(u.OverrideBlank(dataItem("PremiumPct"), 0, "", 2)))
            d.AddParameter("@GrossAmount", u.OverrideBlank(dataItem("GrossAmount"), 0, "", 2))
            d.AddParameter("@Commission", u.DBValue(u.OverrideBlank(dataItem("Commission"), 0, "", 2)))
            d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(dataItem("PCurrencyID"), "")))
            ' A blank exchange rate defaults to 1, while blank amounts default to 0.
            d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(dataItem("PExchangeRate"), 1, "", 6), 24, 7)
            d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.OverrideBlank(dataItem("PTotalCost"), 0, "", 2))
            d.AddParameter("@DetailVendorKey", u.DBValue(u.OverrideBlank(dataItem("DetailVendorKey"), 0, ""), 0))
            d.AddParameter("@Bucket", u.DBValue(u.OverrideBlank(dataItem("Bucket"), 0, ""), 0))
            d.AddParameter("@SalesTaxAmount", u.OverrideBlank(dataItem("SalesTaxAmount"), 0, "", 2))
            d.AddParameter("@SalesTax1Amount", u.OverrideBlank(dataItem("SalesTax1Amount"), 0, "", 2))
            d.AddParameter("@SalesTax2Amount", u.OverrideBlank(dataItem("SalesTax2Amount"), 0, "", 2))
            d.AddParameter("@NoFinancialUpdate", noFinancialUpdate)
            ' Both flags are always 1 from this entry point.
            d.AddParameter("@SelectUpdate", 1L)
            d.AddParameter("@UpdateSingleSpot", 1L)
            d.AddParameter("@MaterialsSent", u.OverrideBlank(dataItem("MaterialsSent"), 0, ""))
            d.AddParameter("@MaterialsSentDate", u.DBValue(dataItem("MaterialsSentDate")))
            d.ExecNonQuery("sptPurchaseOrderDetailUpdate")
            ' A negative return value is an error code. Codes -1 to -6 map to messages -201 to
            ' -206, tagged with the line key. Any other negative value adds no error. In both
            ' cases custom fields and taxes are skipped.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("-201", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                    Case -2
                        appendError("-202", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                    Case -3
                        appendError("-203", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                    Case -4
                        appendError("-204", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                    Case -5
                        appendError("-205", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                    Case -6
                        appendError("-206", "row", CStr(u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                End Select
            Else
                ' A positive return value is taken as the saved line's key and written back into
                ' dataItem. This lets a newly created line (sent with key 0) have its custom
                ' fields, taxes and budget warnings tied to the right key. A return of 0 leaves
                ' the key as sent.
                If d.ReturnValue > 0 Then dataItem("PurchaseOrderDetailKey") = d.ReturnValue
                If dataItem("CF") IsNot Nothing Then
                    Dim cfm As New CFManager()
                    ' Custom fields are saved only when they validate; if validation fails they
                    ' are skipped without adding an error.
                    If cfm.validate(dataItem("CF"), False) Then cfm.save(dataItem("CF"), "PO_Detail", CLng(u.DBValue(dataItem("PurchaseOrderDetailKey"))), userKey)
                End If
                ' The lineTaxes array is applied only after the line itself has been saved.
                updateTaxes(dataItem, taxes)
            End If
        Catch ex As Exception
            ' The exception message becomes a row error, and execution still goes on to logging
            ' and budget warnings.
            appendError(ex.Message & " ", "row", "", "")
        End Try

        ' This uses podKey as read before the update, so a newly created line is never logged even
        ' after it gets a key.
        If bLog = True Then logChanges(poKey, podKey, rOldRow)

        'this is needed because the warning no longer comes from the update call
        'with the addition of the how much can we spot
        Dim budgetTable As DataTable = getBudgetWarnings(dataItem)
        ' Warnings are built from dataItem after the key write-back, because the update procedure
        ' does not return them.
        data.Add("BudgetWarning", budgetTable)

        Return response

    End Function

    ''' <summary>
    ''' Returns True when podKey is 0 or less, or when no stored line has that key. Otherwise it
    ''' compares the stored order key with poKey; a null stored key compares as 0.
    ''' </summary>
    Private Function detailBelongsToOrder(ByVal podKey As Long, ByVal poKey As Long) As Boolean
        If podKey <= 0 Then Return True
        Dim sSQL As String = "select PurchaseOrderKey from tPurchaseOrderDetail (nolock) where PurchaseOrderDetailKey = " & podKey
        d.RemoveParameters()
        Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)
        If d.Populated = False Then Return True
        Return u.OverrideNull(r("PurchaseOrderKey"), 0) = poKey
    End Function

    '**************************************************
    'Log changes to helper fields within the line detail
    '**************************************************
    Private Sub logChanges(ByVal poKey As Long, ByVal podKey As Long, ByVal oldRow As DataRow)
        Dim strC As String
        Dim strLog As String
        Dim poNum As String = ""
        Dim lineNumber As String = ""
        Dim adjNumber As String = ""
        Dim oldUnitCost, oldCommission, oldQuantity As Double
        Dim newUnitCost, newCommission, newQuantity As Double
        Dim projKey As Long
        Dim orderDate As String = ""

        Dim sSQL As String
        'Note: poNumber is located in tPurchaseOrder instead of tPurchaseOrderDetail, must query its value
        sSQL = "Select pod.Quantity, pod.UnitCost, pod.Markup, pod.DetailOrderDate "
        sSQL &= " , pod.LineNumber, pod.AdjustmentNumber, pod.ProjectKey, po.PurchaseOrderNumber "
        sSQL &= " from tPurchaseOrderDetail pod (nolock) "
        sSQL &= " inner join tPurchaseOrder po (nolock) On pod.PurchaseOrderKey = po.PurchaseOrderKey"
        sSQL &= " where pod.PurchaseOrderDetailKey = " & podKey
        d.RemoveParameters()
        Dim r As DataRow
        ' The same columns are read again after the update. Labels come from the old row and the
        ' compared values from both rows.
        r = d.ExecuteDataRow(CommandType.Text, sSQL)
        ' If the line no longer exists, nothing is logged.
        If d.Populated = False Then Exit Sub

        poNum = u.OverrideNull(oldRow("PurchaseOrderNumber"), "")
        lineNumber = u.OverrideNull(oldRow("LineNumber"), "")
        adjNumber = u.OverrideNull(oldRow("AdjustmentNumber"), "")
        projKey = u.OverrideNull(oldRow("ProjectKey"), 0)
        orderDate = u.OverrideNull(oldRow("DetailOrderDate"), "")
        ' Only the date part is kept in the log label.
        orderDate = u.FormatDate(orderDate, , FormatDateTypes.Date)

        oldUnitCost = u.OverrideNull(oldRow("UnitCost"), 0, 4)
        ' The Markup column is logged under the label "Commission".
        oldCommission = u.OverrideNull(oldRow("Markup"), 0, 4)
        oldQuantity = u.OverrideNull(oldRow("Quantity"), 0, 4)
        newUnitCost = u.OverrideNull(r("UnitCost"), 0, 4)
        newCommission = u.OverrideNull(r("Markup"), 0, 4)
        newQuantity = u.OverrideNull(r("Quantity"), 0, 4)

        strC = poNum & " - Line:" & lineNumber & " Adj:" & adjNumber & ", " & orderDate & ": "

        ' Each of the three fields is logged as its own event, only when its value changed. For
        ' example, a unit cost going from 12.5 to 15 logs "Unit Cost changed from 12.5 to 15".
        If oldUnitCost <> newUnitCost Then
            strLog = strC & "Unit Cost changed from " & oldUnitCost & " to " & newUnitCost & " "
            f.LogEvent(companyKey, userKey, "Broadcast Order", poKey, "Updated", projKey, strLog)
        End If

        ' Uses the same prefix, so each event names the order, line and adjustment on its own.
        If oldCommission <> newCommission Then
            strLog = strC & "Commission changed from " & oldCommission & " to " & newCommission & " "
            f.LogEvent(companyKey, userKey, "Broadcast Order", poKey, "Updated", projKey, strLog)
        End If

        ' If none of the three values changed, no event is written, even though the update ran.
        If oldQuantity <> newQuantity Then
            strLog = strC & "Quantity changed from " & oldQuantity & " to " & newQuantity & " "
            f.LogEvent(companyKey, userKey, "Broadcast Order", poKey, "Updated", projKey, strLog)
        End If


    End Sub

    '*******************************
    'DeleteDetail
    '*******************************
    Public Function deleteDetail(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        ' Here the order key comes straight from parms rather than from a data item; blank becomes
        ' 0.
        Dim poKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        If checkAccess("tPurchaseOrder", poKey, "media_editbc") = False Then Return setResponseAccessDenied()
        Dim podKey As Long = u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")
        ' This check runs before the delete, so a line key that belongs to another order is
        ' refused even if the user can edit the order that was sent.
        If detailBelongsToOrder(podKey, poKey) = False Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderDetailKey", u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0, ""))
        ' Return codes -1 to -3 map to messages -301 to -303. Other negative codes add no error.
        d.ExecNonQuery("sptPurchaseOrderDetailDeleteSpot")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    appendError("-301", "row", CStr(u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                Case -2
                    appendError("-302", "row", CStr(u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
                Case -3
                    appendError("-303", "row", CStr(u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")), "purchaseorder")
            End Select
        End If

        ' The remaining lines are returned even when the delete failed, so the client gets the
        ' order's current state from the database.
        Dim sSQL As String
        sSQL = "select PurchaseOrderDetailKey, LineNumber from tPurchaseOrderDetail (nolock) "
        sSQL += " where PurchaseOrderKey = " & poKey
        ' dt is not declared here, so the result is shared beyond this method.
        dt = d.ExecuteDataTable(CommandType.Text, sSQL)
        ' When no lines remain, no "lines" table is added at all, rather than an empty one.
        If d.Populated Then
            addTable(dt, "lines")
        End If

        Return response

    End Function


End Class

End Namespace
