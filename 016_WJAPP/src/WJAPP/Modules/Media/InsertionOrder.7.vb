' Updates and deletes single detail lines of an insertion order stored in tPurchaseOrderDetail,
' answering remote requests whose arguments arrive as ASObject maps. Each public method first
' calls initRequest and then checkAccess against the parent purchase order, and returns early if
' either fails. updateDetail reads the line's net, commission and gross before and after the
' sptPurchaseOrderDetailUpdate procedure runs so logChanges can record what changed. Custom fields
' and taxes are saved only when that procedure succeeds. deleteDetail runs the delete procedure
' and returns the order's remaining lines. Both methods share the class's db object, whose
' parameter list is cleared before every command.
Imports System
Imports System.Web
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Templates

Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
  Inherits RemoteObjectHandler
  Implements IValidation

  ''' <summary>
  ''' Saves one detail line from parms("dataItem"), then adds any errors, custom-field and tax
  ''' saves, change-log events and a "BudgetWarning" table to the shared response.
  ''' </summary>
  Function updateDetail(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim detail As ASObject = parms("dataItem")
    ' A blank or missing PurchaseOrderKey becomes 0, and that value is what the access check below
    ' is tested against.
    Dim poKey As Long = util.OverrideBlank(detail("PurchaseOrderKey"), 0L, "")
    Dim lineTaxes As Array = parms("lineTaxes")
    ' Sent unchanged to the procedure as @NoFinancialUpdate; a blank value becomes 0.
    Dim noFinancialUpdate As Long = util.OverrideBlank(parms("LockDetail"), 0L, "")

    If Not checkAccess("tPurchaseOrder", poKey, "media_editio", True, False, False, "") Then Return setResponseAccessDenied()
    Dim podKey As Long = util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, "")

    'Need to get the old values for logging purposes
    Dim bDoLog As Boolean = False
    ' Captures the figures as they stand before the update; logChanges runs the same select
    ' afterwards so the two rows can be compared column by column.
    Dim sQuery As String = "select pod.TotalCost, pod.Markup, pod.GrossAmount "
    sQuery &= " , pod.LineNumber, pod.AdjustmentNumber, pod.ProjectKey, po.PurchaseOrderNumber "
    sQuery &= " from tPurchaseOrderDetail pod (nolock) "
    sQuery &= " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey"
    sQuery &= " where pod.PurchaseOrderDetailKey = " & podKey
    db.RemoveParameters(False)
    Dim oldRow As DataRow = db.ExecuteDataRow(CommandType.Text, sQuery)
    ' Logging is enabled only when a row exists for podKey. If the key matches nothing, for
    ' example when it is 0, no change events are written.
    If db.Populated Then bDoLog = True

    Try
      ' Clears any parameters left on the shared db object so only the ones below reach the
      ' procedure.
      db.RemoveParameters(False)
      db.AddParameter("@PurchaseOrderDetailKey", util.DBValue(detail("PurchaseOrderDetailKey")), 0, 0)
      db.AddParameter("@PurchaseOrderKey", util.DBValue(poKey), 0, 0)
      db.AddParameter("@LineNumber", util.DBValue(detail("LineNumber"), 0L), 0, 0)
      db.AddParameter("@AdjustmentNumber", util.OverrideBlank(detail("AdjustmentNumber"), 0L, ""), 0, 0)
      db.AddParameter("@ProjectKey", util.DBValue(detail("ProjectKey"), 0L), 0, 0)
      db.AddParameter("@TaskKey", util.DBValue(detail("TaskKey"), 0L), 0, 0)
      db.AddParameter("@ItemKey", util.DBValue(detail("ItemKey"), 0L), 0, 0)
      db.AddParameter("@ClassKey", util.DBValue(detail("ClassKey"), 0L), 0, 0)
      db.AddParameter("@ShortDescription", util.DBValue(detail("ShortDescription")), 0, 0)
      ' The trailing argument of OverrideBlank matches the precision used for each value: 4 for
      ' quantities and unit prices, 2 for money amounts.
      db.AddParameter("@Quantity", util.OverrideBlank(detail("Quantity"), 0.0, "", 4), 0, 0)
      db.AddParameter("@UnitCost", util.OverrideBlank(detail("UnitCost"), 0.0, "", 4), 0, 0)
      db.AddParameter("@UnitDescription", util.DBValue(detail("UnitDescription")), 0, 0)
      db.AddParameter("@TotalCost", util.OverrideBlank(detail("TotalCost"), 0.0, "", 2), 0, 0)
      db.AddParameter("@UnitRate", util.OverrideBlank(detail("UnitRate"), 0.0, "", 4), 0, 0)
      db.AddParameter("@Billable", util.OverrideBlank(detail("Billable"), 0L, ""), 0, 0)
      db.AddParameter("@Markup", util.DBValue(detail("Markup")), 0, 0)
      db.AddParameter("@BillableCost", util.OverrideBlank(detail("BillableCost"), 0.0, "", 4), 0, 0)
      db.AddParameter("@LongDescription", util.DBValue(detail("LongDescription")), 0, 0)
      db.AddParameter("@InteractiveAdUnitName", util.DBValue(detail("InteractiveAdUnitName")), 0, 0)
      db.AddParameter("@CustomFieldKey", util.DBValue(detail("CustomFieldKey")), 0, 0)
      db.AddParameter("@DetailOrderDate", util.DBValue(detail("DetailOrderDate")), 0, 0)
      db.AddParameter("@DetailOrderEndDate", util.DBValue(detail("DetailOrderEndDate")), 0, 0)
      db.AddParameter("@UserDate1", util.DBValue(detail("UserDate1")), 0, 0)
      db.AddParameter("@UserDate2", util.DBValue(detail("UserDate2")), 0, 0)
      db.AddParameter("@UserDate3", util.DBValue(detail("UserDate3")), 0, 0)
      db.AddParameter("@UserDate4", util.DBValue(detail("UserDate4")), 0, 0)
      db.AddParameter("@UserDate5", util.DBValue(detail("UserDate5")), 0, 0)
      db.AddParameter("@UserDate6", util.DBValue(detail("UserDate6")), 0, 0)
      db.AddParameter("@OrderDays", util.DBValue(detail("OrderDays")), 0, 0)
      db.AddParameter("@OrderTime", util.DBValue(detail("OrderTime")), 0, 0)
      db.AddParameter("@OrderLength", util.DBValue(detail("OrderLength")), 0, 0)
      db.AddParameter("@Taxable", util.OverrideBlank(detail("Taxable"), 0L, ""), 0, 0)
      db.AddParameter("@Taxable2", util.OverrideBlank(detail("Taxable2"), 0L, ""), 0, 0)
      db.AddParameter("@OfficeKey", util.DBValue(detail("OfficeKey"), 0L), 0, 0)
      db.AddParameter("@DepartmentKey", util.DBValue(detail("DepartmentKey"), 0L), 0, 0)
      db.AddParameter("@Quantity1", util.DBValue(util.OverrideBlank(detail("Quantity1"), 0.0, "", 2)), 0, 0)
      db.AddParameter("@Quantity2", util.DBValue(util.OverrideBlank(detail("Quantity2"), 0.0, "", 2)), 0, 0)
      db.AddParameter("@LineType", util.DBValue(detail("LineType")), 0, 0)
      db.AddParameter("@MediaPremiumKey", util.DBValue(detail("MediaPremiumKey"), 0L), 0, 0)
      db.AddParameter("@PremiumAmountType", util.DBValue(detail("PremiumAmountType")), 0, 0)
      db.AddParameter("@PremiumPct", util.DBValue(util.OverrideBlank(detail("PremiumPct"), 0.0, "", 2)), 0, 0)
      db.AddParameter("@GrossAmount", util.OverrideBlank(detail("GrossAmount"), 0.0, "", 2), 0, 0)
      db.AddParameter("@Commission", util.DBValue(util.OverrideBlank(detail("Commission"), 0.0, "", 2)), 0, 0)
      db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, util.DBValue(util.OverrideBlank(detail("PCurrencyID"), "")), 0, 0)
      ' A blank exchange rate becomes 1.0, not 0, so foreign-currency figures are not zeroed.
      db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, util.OverrideBlank(detail("PExchangeRate"), 1.0, "", 6), 24, 7)
      db.AddParameter("@PTotalCost", SqlDbType.Money, 16, util.OverrideBlank(detail("PTotalCost"), 0.0, "", 2), 0, 0)
      db.AddParameter("@DetailVendorKey", util.DBValue(util.OverrideBlank(detail("DetailVendorKey"), 0L, ""), 0L), 0, 0)
      db.AddParameter("@Bucket", util.DBValue(util.OverrideBlank(detail("Bucket"), 0L, ""), 0L), 0, 0)
      db.AddParameter("@SalesTaxAmount", util.OverrideBlank(detail("SalesTaxAmount"), 0.0, "", 2), 0, 0)
      db.AddParameter("@SalesTax1Amount", util.OverrideBlank(detail("SalesTax1Amount"), 0.0, "", 2), 0, 0)
      db.AddParameter("@SalesTax2Amount", util.OverrideBlank(detail("SalesTax2Amount"), 0.0, "", 2), 0, 0)
      db.AddParameter("@NoFinancialUpdate", noFinancialUpdate, 0, 0)

      db.AddParameter("@MaterialsSent", util.OverrideBlank(detail("MaterialsSent"), 0L, ""), 0, 0)
      db.AddParameter("@MaterialsSentDate", util.DBValue(detail("MaterialsSentDate")), 0, 0)

      db.ExecNonQuery("sptPurchaseOrderDetailUpdate")

      ' Return values -1 through -5 become row errors "-201" through "-205", tagged with the
      ' detail key; for example, -3 yields "-203". Any other negative value adds no error, and
      ' zero or above is treated as success.
      If db.ReturnValue < 0 Then
        Select Case db.ReturnValue
          Case -1
            appendError("-201", "row", util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
          Case -2
            appendError("-202", "row", util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
          Case -3
            appendError("-203", "row", util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
          Case -4
            appendError("-204", "row", util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
          Case -5
            appendError("-205", "row", util.OverrideBlank(detail("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
        End Select
      Else
        ' Custom fields are saved only when the client sent a "CF" entry. A positive return value
        ' replaces the detail key first, so the fields attach to the key the procedure reported
        ' rather than to the one the client sent.
        If detail("CF") IsNot Nothing Then
          If db.ReturnValue > 0 Then detail("PurchaseOrderDetailKey") = db.ReturnValue
          Dim m As New CFManager
          If m.validate(detail("CF"), False) Then
            m.save(detail("CF"), "PO_Detail", util.DBValue(detail("PurchaseOrderDetailKey")), userKey)
          End If
        End If

        ' Tax lines are written only on the success branch, after the detail row itself has been
        ' saved.
        updateTaxes(detail, lineTaxes)

      End If
    Catch ex As Exception
      ' An exception becomes a row error instead of ending the request, so logging and budget
      ' warnings below still run.
      appendError(ex.Message & " ", "row", "", "")
    End Try

    ' Runs even when the update reported an error. If the row did not change, the re-read values
    ' equal the old ones and no event is written.
    If bDoLog Then
      logChanges(poKey, podKey, oldRow)
    End If

    ' Receives the detail map after its key may have been replaced above.
    Dim budgetWarningTable As DataTable = getBudgetWarnings(detail)
    data.Add("BudgetWarning", budgetWarningTable)

    Return response
  End Function

  ''' <summary>
  ''' Compares the pre-update row with a fresh read of the same line and writes one "Insertion
  ''' Order" event per changed figure.
  ''' </summary>
  Private Sub logChanges(ByVal poKey As Long, ByVal podKey As Long, ByVal oldRow As DataRow)
    Dim sPoNum As String = ""
    Dim sLineNum As String = ""
    Dim sAdjNum As String = ""
    Dim nProjectKey As Long = 0
    Dim dOldNet As Double
    Dim dOldCommission As Double
    Dim dOldGross As Double
    Dim dNewNet As Double
    Dim dNewCommission As Double
    Dim dNewGross As Double

    Dim sQuery As String = "select pod.TotalCost, pod.Markup, pod.GrossAmount "
    sQuery &= " , pod.LineNumber, pod.AdjustmentNumber, pod.ProjectKey, po.PurchaseOrderNumber "
    sQuery &= " from tPurchaseOrderDetail pod (nolock) "
    sQuery &= " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey"
    sQuery &= " where pod.PurchaseOrderDetailKey = " & podKey
    db.RemoveParameters(False)
    Dim newRow As DataRow = db.ExecuteDataRow(CommandType.Text, sQuery)
    ' If the line no longer exists, nothing is logged.
    If Not db.Populated Then Exit Sub

    ' The order number, line, adjustment and project are taken from the old row, so events are
    ' labelled with the line's identity before the update.
    sPoNum = util.OverrideNull(oldRow("PurchaseOrderNumber"), "")
    sLineNum = util.OverrideNull(oldRow("LineNumber"), "")
    sAdjNum = util.OverrideNull(oldRow("AdjustmentNumber"), "")
    nProjectKey = util.OverrideNull(oldRow("ProjectKey"), 0L)
    ' Net and gross are compared at 2 places and commission (Markup) at 4. Example: TotalCost
    ' 100.00 becoming 120.50 produces "<PO number> - Line:3 Adj:0: Net changed from 100 to 120.5".
    dOldNet = util.OverrideNull(oldRow("TotalCost"), 0.0, 2)
    dOldCommission = util.OverrideNull(oldRow("Markup"), 0.0, 4)
    dOldGross = util.OverrideNull(oldRow("GrossAmount"), 0.0, 2)
    dNewNet = util.OverrideNull(newRow("TotalCost"), 0.0, 2)
    dNewCommission = util.OverrideNull(newRow("Markup"), 0.0, 4)
    dNewGross = util.OverrideNull(newRow("GrossAmount"), 0.0, 2)

    Dim sDesc As String = sPoNum & " - Line:" & sLineNum & " Adj:" & sAdjNum & ": "

    ' Each figure is checked separately, so one update can write up to three events.
    If dOldNet <> dNewNet Then
      Dim sDescNet As String = sDesc & "Net changed from " & dOldNet & " to " & dNewNet & " "
      f.LogEvent(userKey, "Insertion Order", poKey, "Updated", nProjectKey, sDescNet, "", "", 0L)
    End If
    If dOldCommission <> dNewCommission Then
      Dim sDescComm As String = sDesc & "Commission changed from " & dOldCommission & " to " & dNewCommission & " "
      f.LogEvent(userKey, "Insertion Order", poKey, "Updated", nProjectKey, sDescComm, "", "", 0L)
    End If
    If dOldGross <> dNewGross Then
      Dim sDescGross As String = sDesc & "Gross changed from " & dOldGross & " to " & dNewGross & " "
      f.LogEvent(userKey, "Insertion Order", poKey, "Updated", nProjectKey, sDescGross, "", "", 0L)
    End If
  End Sub

  ''' <summary>
  ''' Deletes one detail line, then returns the purchase order's remaining lines in a "lines" table.
  ''' </summary>
  Function deleteDetail(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    ' Access is checked on the PurchaseOrderKey the client sent, not on one looked up from the
    ' detail key.
    Dim poKey As Long = util.OverrideBlank(parms("PurchaseOrderKey"), 0L, "")

    If Not checkAccess("tPurchaseOrder", poKey, "media_editio", True, False, False, "") Then Return setResponseAccessDenied()

    db.RemoveParameters(False)
    db.AddParameter("@PurchaseOrderDetailKey", util.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), 0, 0)
    db.AddParameter("@UserKey", userKey, 0, 0)
    db.ExecNonQuery("sptPurchaseOrderDetailDelete")

    ' Return values -1 through -3 become row errors "-301" through "-303"; any other value adds no
    ' error.
    If db.ReturnValue < 0 Then
      Select Case db.ReturnValue
        Case -1
          appendError("-301", "row", util.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
        Case -2
          appendError("-302", "row", util.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
        Case -3
          appendError("-303", "row", util.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
      End Select
    End If

    ' The lines are re-read whether or not the delete succeeded, so the client receives the
    ' current LineNumber values either way.
    Dim sQuery As String = "select PurchaseOrderDetailKey, LineNumber from tPurchaseOrderDetail (nolock) "
    sQuery &= " where PurchaseOrderKey = " & poKey.ToString

    dt = db.ExecuteDataTable(CommandType.Text, sQuery)
    ' When the order has no detail lines left, no "lines" table is added to the response.
    If db.Populated Then addTable(dt, "lines", "")

    Return response
  End Function

End Class
End Namespace
