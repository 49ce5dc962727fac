' Saves one purchase order detail line sent by a remote client and returns a response carrying a
' key map and result data. insertDetail checks edit access on the parent order and validates
' custom fields. When the company preference says so, it asks the database whether the line would
' overrun the project budget before saving. It then writes the line through one stored procedure,
' turns negative return codes into row errors, and saves custom fields against the returned key.
' createMapItem builds the old-to-new key pairs the client uses to match its rows.
' getBudgetWarnings stages the line's project, task and item in a temporary table so a multi-line
' over-budget procedure can report warnings when the blocking check is off.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJ.Extensions
Imports System.Data.SqlClient
Imports WJAPP.Extensions
Imports WJAPP.Types
Imports WJAPP.Modules.Admin
Imports WJAPI.Classes
Imports System.Web
Imports GALTEVIO

Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function insertDetail(ByVal request As ASObject) As ASObject
        ' parms, dataItem and response are only usable once initRequest succeeds; on failure the
        ' current response is returned and nothing below runs.
        If Not initRequest(request, True, False) Then Return response

        Dim dataItem As ASObject = parms("dataItem")
        Dim keyMap As New ArrayList
        Dim cfm As New CFManager
        Dim key As Long
        ' Stays 0 when no preference row exists, so the blocking budget check is skipped and
        ' budget warnings are gathered after the save instead.
        Dim POCheckBudget As Long = 0

        ' Access is checked against the parent purchase order key, with a blank key treated as 0.
        If Not checkAccess("tPurchaseOrder", form.OverrideBlank(dataItem("PurchaseOrderKey"), 0, ""), "purch_editpo", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        ' Custom fields are checked before any write. On failure the row gets error -502 and the
        ' key map pairs the detail key with itself, so the client keeps its own row key.
        If Not dataItem("CF") Is Nothing Then
            If Not cfm.validate(dataItem("CF"), False) Then
                appendError("-502", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                keyMap.Add(createMapItem(form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")))
                response("keyMap") = keyMap.ToArray
                Return response
            End If
        End If

        Dim drPref As DataRow = f.GetPreferenceRow(companyKey)
        If Not drPref Is Nothing Then
            POCheckBudget = form.OverrideNull(drPref("POCheckBudget"), 0)
        End If

        ' Blocking mode: a negative return from the over-budget procedure stops the save with
        ' error -601, again with a self-mapped key. The shared db parameters are cleared first
        ' because every command reuses the same parameter list.
        If POCheckBudget = 1 Then
            'Prevent detail insert if over budget
            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", form.OverrideBlank(dataItem("ProjectKey"), 0, ""), 0, 0)
            db.AddParameter("@ItemKey", form.OverrideBlank(dataItem("ItemKey"), 0, ""), 0, 0)
            db.AddParameter("@PurchaseOrderDetailKey", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), 0, 0)
            db.AddParameter("@PurchaseOrderKey", form.DBValue(dataItem("PurchaseOrderKey")), 0, 0)
            db.AddParameter("@TotalCost", form.OverrideBlank(dataItem("TotalCost"), 0.0, "", 2), 0, 0)
            db.ExecNonQuery("spProjectOverBudgetBeforeSave")

            If db.ReturnValue < 0 Then
                appendError("-601", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                keyMap.Add(createMapItem(form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")))
                response("keyMap") = keyMap.ToArray
                Return response
            End If
        End If

        ' Any exception below is recorded as an error with no row key. The method then still
        ' builds the key map and runs the later steps.
        Try
            db.RemoveParameters(False)
            ' The detail key sent by the client is passed through. A non-negative return value
            ' from the procedure is taken as the saved row's key.
            db.AddParameter("@PurchaseOrderDetailKey", form.DBValue(dataItem("PurchaseOrderDetailKey")), 0, 0)
            db.AddParameter("@PurchaseOrderKey", form.DBValue(dataItem("PurchaseOrderKey")), 0, 0)
            db.AddParameter("@LineNumber", form.DBValue(dataItem("LineNumber"), 0), 0, 0)
            db.AddParameter("@AdjustmentNumber", form.OverrideBlank(dataItem("AdjustmentNumber"), 0, ""), 0, 0)
            db.AddParameter("@ProjectKey", form.DBValue(dataItem("ProjectKey"), 0), 0, 0)
            db.AddParameter("@TaskKey", form.DBValue(dataItem("TaskKey"), 0), 0, 0)
            db.AddParameter("@ItemKey", form.DBValue(dataItem("ItemKey"), 0), 0, 0)
            db.AddParameter("@ClassKey", form.DBValue(dataItem("ClassKey"), 0), 0, 0)
            db.AddParameter("@ShortDescription", form.DBValue(dataItem("ShortDescription")), 0, 0)
            db.AddParameter("@Quantity", form.OverrideBlank(dataItem("Quantity"), 0.0, "", 4), 0, 0)
            db.AddParameter("@UnitCost", form.OverrideBlank(dataItem("UnitCost"), 0.0, "", 4), 0, 0)
            db.AddParameter("@UnitDescription", form.DBValue(dataItem("UnitDescription")), 0, 0)
            db.AddParameter("@TotalCost", form.OverrideBlank(dataItem("TotalCost"), 0.0, "", 2), 0, 0)
            db.AddParameter("@UnitRate", form.OverrideBlank(dataItem("UnitRate"), 0.0, "", 4), 0, 0)
            db.AddParameter("@Billable", form.OverrideBlank(dataItem("Billable"), 0, ""), 0, 0)
            db.AddParameter("@Markup", form.DBValue(dataItem("Markup")), 0, 0)
            db.AddParameter("@BillableCost", form.OverrideBlank(dataItem("BillableCost"), 0.0, "", 4), 0, 0)

            db.AddParameter("@LongDescription", form.DBValue(dataItem("LongDescription")), 0, 0)
            db.AddParameter("@CustomFieldKey", form.DBValue(dataItem("CustomFieldKey")), 0, 0)
            db.AddParameter("@DetailOrderDate", form.DBValue(dataItem("DetailOrderDate")), 0, 0)
            db.AddParameter("@DetailOrderEndDate", form.DBValue(dataItem("DetailOrderEndDate")), 0, 0)
            db.AddParameter("@UserDate1", form.DBValue(dataItem("UserDate1")), 0, 0)
            db.AddParameter("@UserDate2", form.DBValue(dataItem("UserDate2")), 0, 0)
            db.AddParameter("@UserDate3", form.DBValue(dataItem("UserDate3")), 0, 0)
            db.AddParameter("@UserDate4", form.DBValue(dataItem("UserDate4")), 0, 0)
            db.AddParameter("@UserDate5", form.DBValue(dataItem("UserDate5")), 0, 0)
            db.AddParameter("@UserDate6", form.DBValue(dataItem("UserDate6")), 0, 0)
            db.AddParameter("@OrderDays", form.DBValue(dataItem("OrderDays")), 0, 0)
            db.AddParameter("@OrderTime", form.DBValue(dataItem("OrderTime")), 0, 0)
            db.AddParameter("@OrderLength", form.DBValue(dataItem("OrderLength")), 0, 0)
            db.AddParameter("@Taxable", form.OverrideBlank(dataItem("Taxable"), 0, ""), 0, 0)
            db.AddParameter("@Taxable2", form.OverrideBlank(dataItem("Taxable2"), 0, ""), 0, 0)
            db.AddParameter("@OfficeKey", form.DBValue(dataItem("OfficeKey"), 0), 0, 0)
            db.AddParameter("@DepartmentKey", form.DBValue(dataItem("DepartmentKey"), 0), 0, 0)
            db.AddParameter("@Quantity1", form.DBValue(form.OverrideBlank(dataItem("Quantity1"), 0.0, "", 2)), 0, 0)
            db.AddParameter("@Quantity2", form.DBValue(form.OverrideBlank(dataItem("Quantity2"), 0.0, "", 2)), 0, 0)

            db.AddParameter("@LineType", form.DBValue(dataItem("LineType")), 0, 0)

            db.AddParameter("@MediaPremiumKey", form.DBValue(dataItem("MediaPremiumKey"), 0), 0, 0)
            db.AddParameter("@PremiumAmountType", form.DBValue(dataItem("PremiumAmountType")), 0, 0)
            db.AddParameter("@PremiumPct", form.DBValue(form.OverrideBlank(dataItem("PremiumPct"), 0.0, "", 2)), 0, 0)
            db.AddParameter("@GrossAmount", form.OverrideBlank(dataItem("GrossAmount"), 0.0, "", 2), 0, 0)
            db.AddParameter("@Commission", form.DBValue(form.OverrideBlank(dataItem("Commission"), 0.0, "", 2)), 0, 0)

            ' The currency fields carry explicit SQL types. A blank exchange rate defaults to 1.0
            ' rather than 0, and a blank currency ID defaults to an empty value.
            db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, form.DBValue(form.OverrideBlank(dataItem("PCurrencyID"), "")), 0, 0)
            db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, form.OverrideBlank(dataItem("PExchangeRate"), 1.0, "", 6), 24, 7)
            db.AddParameter("@PTotalCost", SqlDbType.Money, 16, form.OverrideBlank(dataItem("PTotalCost"), 0.0, "", 2), 0, 0)
            db.AddParameter("@DetailVendorKey", form.DBValue(form.OverrideBlank(dataItem("DetailVendorKey"), 0, ""), 0), 0, 0)
            db.AddParameter("@Bucket", form.DBValue(form.OverrideBlank(dataItem("Bucket"), 0, ""), 0), 0, 0)
            db.AddParameter("@SalesTaxAmount", form.OverrideBlank(dataItem("SalesTaxAmount"), 0.0, "", 2), 0, 0)
            db.AddParameter("@SalesTax1Amount", form.OverrideBlank(dataItem("SalesTax1Amount"), 0.0, "", 2), 0, 0)
            db.AddParameter("@SalesTax2Amount", form.OverrideBlank(dataItem("SalesTax2Amount"), 0.0, "", 2), 0, 0)

            db.ExecNonQuery("sptPurchaseOrderDetailUpdate")

            ' Return codes -5 through -1 map in reverse to errors -201 through -205; for example,
            ' -3 becomes -203. Any other negative value adds no error.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -5
                        appendError("-201", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                    Case -4
                        appendError("-202", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                    Case -3
                        appendError("-203", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                    Case -2
                        appendError("-204", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                    Case -1
                        appendError("-205", "row", form.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, ""), "purchaseorder")
                End Select
            Else
                key = db.ReturnValue
                data.Add("PurchaseOrderDetailKey", key)

                ' Validated again because the earlier check only ran the failure branch. On
                ' success, values are saved under "PO_Detail" with the new key and the current
                ' user.
                If Not dataItem("CF") Is Nothing Then
                    If cfm.validate(dataItem("CF"), False) Then
                        cfm.save(dataItem("CF"), "PO_Detail", key, userKey)
                    End If
                End If

            End If
        Catch ex As Exception
            appendError(ex.Message & " ", "row", "", "")
        End Try
        ' Reached after success and after errors alike. When the save failed or threw, key is
        ' still 0, so the client receives "0" as the new key.
        keyMap.Add(createMapItem(form.OverrideBlank(dataItem("PurchaseOrderDetailKey")), CStr(key)))
        response("keyMap") = keyMap.ToArray()

        ' Warnings are fetched only when blocking is off, so overruns are reported without
        ' stopping the save. This happens even if the save itself failed.
        If POCheckBudget = 0 Then
            Dim BudgetWarningTable As DataTable = getBudgetWarnings(dataItem)
            data.Add("BudgetWarning", BudgetWarningTable)
        End If

        ' A missing POApproverLowerLimit parameter counts as False. When it is true,
        ' updateSelnorexApprover runs for the parent order after the line change.
        Dim POApproverLowerLimit As Boolean = form.OverrideBlank(parms("POApproverLowerLimit"), False, "")
        If POApproverLowerLimit Then
            updateSelnorexApprover(form.OverrideBlank(dataItem("PurchaseOrderKey"), 0, ""))
        End If
        Return response

    End Function

    ''' <summary>
    ''' Builds one key map entry for the "lines" table, pairing the client's old key with the saved
    ''' key.
    ''' </summary>
    Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
        Dim am As New ASObject
        am("table") = "lines"
        am("NewKey") = newKey
        am("OldKey") = oldKey
        Return am
    End Function

    ''' <summary>
    ''' Returns the over-budget rows for a single line's project, task and item, or an empty table
    ''' if anything fails.
    ''' </summary>
    Private Function getBudgetWarnings(ByVal updated As ASObject) As DataTable
        Dim sql As String
        Dim DataTable As New DataTable

        ' Keeps one connection open across the commands below. A SQL Server #temp table lives only
        ' for its session, so closing between commands would drop #items before the procedure
        ' runs.
        db.AutoCloseConnection = False
        db.RemoveParameters(False)
        sql = "create table #items(ProjectKey int null, TaskKey int null, ItemKey int null)"
        db.ExecNonQuery(CommandType.Text, sql, True)

        Try
            db.RemoveParameters(False)
            ' Blank keys become 0, so the staged row always has values rather than blanks.
            db.AddParameter("@projectKey", form.OverrideBlank(updated("ProjectKey"), 0, ""), 0, 0)
            db.AddParameter("@taskKey", form.OverrideBlank(updated("TaskKey"), 0, ""), 0, 0)
            db.AddParameter("@itemKey", form.OverrideBlank(updated("ItemKey"), 0, ""), 0, 0)
            sql = "insert #items ( ProjectKey, TaskKey, ItemKey) values (@projectKey, @taskKey, @itemKey) "
            db.ExecNonQuery(CommandType.Text, sql, True)

            db.RemoveParameters(False)
            ' Parameters are cleared because the procedure is called with none.
            DataTable = db.ExecuteDataTable(CommandType.StoredProcedure, "spProjectOverBudgetMultiple")

        Catch ex As Exception

        End Try

        ' Releases the connection held open above, and with it the #items table.
        db.CloseConnection()

        Return DataTable

    End Function

End Class
End Namespace
