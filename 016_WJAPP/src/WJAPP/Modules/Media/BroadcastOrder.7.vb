' Handles a broadcast order's delete request, the loading of its detail lines with line taxes, and
' the saving of one detail line followed by a budget check. Each public method starts with
' initRequest and then checkAccess on tPurchaseOrder, and returns early if either fails. Only
' after that does it run its stored procedures through d. Each call is preceded by
' RemoveParameters, so it gets only the parameters added after that point. Results go into data or
' response for the caller. deleteData and getBudgetWarnings both use the dt field, while
' insertDetail declares a local dt that shadows it.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.MD
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports Chilkat
Imports Aspose.Pdf

Namespace WJAPP.Modules.Media
    Partial Public Class BroadcastOrder
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Deletes the order only after the edit-right check passes. Attachments are removed before
        ''' the order's own delete procedure runs.
        ''' </summary>
        Public Function deleteData(request As ASObject) As ASObject
            If Not Me.initRequest(request, True) Then Return response
            Dim key As Long = u.OverrideBlank((CType(parms, Hashtable))("PurchaseOrderKey"), 0L)
            If Not Me.checkAccess("tPurchaseOrder", key, "media_editbc", True) Then Return Me.setResponseAccessDenied()
            deleteAttachments(key)
            ' The number and vendor are read before the delete because, once the delete succeeds,
            ' they are only needed for the event log text.
            Dim poNumber As String = ""
            Dim vendorID As String = ""
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", key)
            dt = d.ExecuteDataTable("sptPurchaseOrderGet")
            ' They are read only when the lookup is Populated. Otherwise both stay empty and the
            ' log falls back to the generic message.
            If d.Populated Then
                poNumber = u.OverrideBlank(dt.Rows(0)("PurchaseOrderNumber"), "")
                vendorID = u.OverrideBlank(dt.Rows(0)("VendorID"), "")
            End If
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", key)
            d.ExecNonQuery("sptPurchaseOrderDelete")
            ' A negative return value means the delete was refused. -1 is reported as lines
            ' applied to vendor invoices and -2 as lines already prebilled. Any other negative
            ' value adds no error.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1 : Me.appendError("This Purchase Order cannot be deleted because lines have been applied To vendor invoices", "row")
                    Case -2 : Me.appendError("This Purchase Order cannot be deleted because lines have been prebilled", "row")
                End Select
            Else
                Dim event_string As String = "Broadcast Order was deleted"
                ' For example, a poNumber of "1001" gives "Broadcast Order 1001 was deleted". An
                ' empty number keeps the plain text.
                If poNumber <> "" Then event_string = "Broadcast Order " & poNumber & " was deleted"
                f.LogEvent(companyKey, userKey, "Broadcast Order", key, "Deleted", 0L, event_string, poNumber, vendorID, 0)
                ' Logging and POUpdatedRTN(key, True) run only on the success path.
                POUpdatedRTN(key, True)
            End If
            Return Me.setResponse()
        End Function

        ''' <summary>
        ''' Lists the attachments recorded for entity "tPurchaseOrder" with this key and deletes
        ''' each one by its AttachmentKey. Nothing is deleted when the list is not Populated.
        ''' </summary>
        Private Sub deleteAttachments(key As Long)
            d.RemoveParameters()
            d.AddParameter("@AssociatedEntity", "tPurchaseOrder")
            d.AddParameter("@EntityKey", key)
            Dim dvAttachmentList As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")
            If d.Populated Then
                For Each drvAttachment As Object In dvAttachmentList
                    Dim akey As Long = u.OverrideNull(drvAttachment("AttachmentKey"), 0L)
                    f.DeleteAttachment(akey, companyKey, userKey)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Read access is checked with an empty right name, where delete and save pass
        ''' "media_editbc".
        ''' </summary>
        Public Function getDetailData(request As ASObject) As ASObject
            If Not Me.initRequest(request, validateTicket:=True) Then Return response
            Dim key As Long = u.OverrideBlank((CType(parms, Hashtable))("PurchaseOrderKey"), 0L)
            If Not Me.checkAccess("tPurchaseOrder", key, "", True) Then Return Me.setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", key)
            Dim dtLines As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")
            Dim alLines As New ArrayList
            Dim cfm As New CFManager
            ' Each line row becomes an ASObject, and its custom field values are attached under
            ' "CF", loaded by that row's CustomFieldKey.
            For Each dRow As DataRow In dtLines.Rows
                Dim rowObj As New ASObject
                rowObj = u.getASObjectFromDataRow(dRow, False)
                rowObj("CF") = cfm.loadCF(0, u.OverrideNull(dRow("CustomFieldKey"), 0), False, userKey)
                alLines.Add(rowObj)
            Next

            ' The lines go out as an array under "lines". The tax rows for every line of the order
            ' are then added as a separate "linetaxes" table, so the client has to match taxes to
            ' lines itself.
            data("lines") = alLines.ToArray
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", key)
            Dim linetaxes As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")
            addTable(linetaxes, "linetaxes")

            Return Me.setResponse()
        End Function

        ''' <summary>
        ''' Saves one detail line through sptPurchaseOrderDetailUpdate, passing the client's
        ''' PurchaseOrderDetailKey. A non-negative return value is taken as the stored line's key.
        ''' </summary>
        Public Function insertDetail(request As ASObject) As ASObject
            If Not Me.initRequest(request, validateTicket:=True) Then Return response
            Dim dataItem As ASObject
            dataItem = CType(parms, Hashtable)("dataItem")
            Dim poKey As Long = u.OverrideBlank(dataItem("PurchaseOrderKey"), 0L)
            Dim keyMap As New ArrayList
            Dim cfm As New CFManager
            If Not Me.checkAccess("tPurchaseOrder", poKey, "media_editbc", True) Then Return Me.setResponseAccessDenied()
            ' Custom fields are validated before any database call. On failure, error "-501" is
            ' tagged with the detail key and the method returns without saving.
            If dataItem("CF") IsNot Nothing AndAlso Not cfm.validate(dataItem("CF")) Then
                Me.appendError("-501", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                Return response
            End If
            Dim newKey As Long
            Try
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderDetailKey", u.DBValue(dataItem("PurchaseOrderDetailKey")))
                d.AddParameter("@PurchaseOrderKey", u.DBValue(dataItem("PurchaseOrderKey")))
                d.AddParameter("@LineNumber", u.DBValue(dataItem("LineNumber"), 0L))
                d.AddParameter("@AdjustmentNumber", u.OverrideBlank(dataItem("AdjustmentNumber"), 0L))
                d.AddParameter("@ProjectKey", u.DBValue(dataItem("ProjectKey"), 0L))
                d.AddParameter("@TaskKey", u.DBValue(dataItem("TaskKey"), 0L))
                d.AddParameter("@ItemKey", u.DBValue(dataItem("ItemKey"), 0L))
                d.AddParameter("@ClassKey", u.DBValue(dataItem("ClassKey"), 0L))
                d.AddParameter("@ShortDescription", u.DBValue(dataItem("ShortDescription")))
                d.AddParameter("@Quantity", u.OverrideBlank(dataItem("Quantity"), 0.0, "", 4))
                d.AddParameter("@UnitCost", u.OverrideBlank(dataItem("UnitCost"), 0.0, "", 4))
                d.AddParameter("@UnitDescription", u.DBValue(dataItem("UnitDescription")))
                d.AddParameter("@TotalCost", u.OverrideBlank(dataItem("TotalCost"), 0.0, "", 2))
                d.AddParameter("@UnitRate", u.OverrideBlank(dataItem("UnitRate"), 0.0, "", 4))
                d.AddParameter("@Billable", u.OverrideBlank(dataItem("Billable"), 0L, ""))
                d.AddParameter("@Markup", u.DBValue(dataItem("Markup")))
                d.AddParameter("@BillableCost", u.OverrideBlank(dataItem("BillableCost"), 0.0, "", 4))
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
                d.AddParameter("@Taxable", u.OverrideBlank(dataItem("Taxable"), 0L, ""))
                d.AddParameter("@Taxable2", u.OverrideBlank(dataItem("Taxable2"), 0L, ""))
                d.AddParameter("@OfficeKey", u.DBValue(dataItem("OfficeKey"), 0L))
                d.AddParameter("@DepartmentKey", u.DBValue(dataItem("DepartmentKey"), 0L))
                d.AddParameter("@Quantity1", u.DBValue(u.OverrideBlank(dataItem("Quantity1"), 0.0, "", 2)))
                d.AddParameter("@Quantity2", u.DBValue(u.OverrideBlank(dataItem("Quantity2"), 0.0, "", 2)))
                d.AddParameter("@LineType", u.DBValue(dataItem("LineType")))
                d.AddParameter("@MediaPremiumKey", u.DBValue(dataItem("MediaPremiumKey"), 0L))
                d.AddParameter("@PremiumAmountType", u.DBValue(dataItem("PremiumAmountType")))
                d.AddParameter("@PremiumPct", u.DBValue(u.OverrideBlank(dataItem("PremiumPct"), 0.0, "", 2)))
                d.AddParameter("@GrossAmount", u.OverrideBlank(dataItem("GrossAmount"), 0.0, "", 2))
                d.AddParameter("@Commission", u.DBValue(u.OverrideBlank(dataItem("Commission"), 0.0, "", 2)))
                d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(dataItem("PCurrencyID"), "")))
                ' The exchange rate and the foreign-currency total are passed with an explicit
                ' SqlDbType. Where the other amounts pass 0.0 as the second argument, the exchange
                ' rate passes 1.0.
                d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(dataItem("PExchangeRate"), 1.0, "", 6), 24, 7)
                d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.OverrideBlank(dataItem("PTotalCost"), 0.0, "", 2))
                d.AddParameter("@DetailVendorKey", u.DBValue(u.OverrideBlank(dataItem("DetailVendorKey"), 0L, ""), 0L))
                d.AddParameter("@Bucket", u.DBValue(u.OverrideBlank(dataItem("Bucket"), 0L, ""), 0L))
                d.AddParameter("@SalesTaxAmount", u.OverrideBlank(dataItem("SalesTaxAmount"), 0.0, "", 2))
                d.AddParameter("@SalesTax1Amount", u.OverrideBlank(dataItem("SalesTax1Amount"), 0.0, "", 2))
                d.AddParameter("@SalesTax2Amount", u.OverrideBlank(dataItem("SalesTax2Amount"), 0.0, "", 2))
                d.AddParameter("@MaterialsSent", u.OverrideBlank(dataItem("MaterialsSent"), 0L, ""))
                d.AddParameter("@MaterialsSentDate", u.DBValue(dataItem("MaterialsSentDate")))
                d.ExecNonQuery("sptPurchaseOrderDetailUpdate")
                ' Return values -1 through -6 map one-to-one to error codes "-201" through "-206",
                ' each tagged with the detail key and "purchaseorder". Any other negative value
                ' adds no error.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1 : Me.appendError("-201", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                        Case -2 : Me.appendError("-202", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                        Case -3 : Me.appendError("-203", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                        Case -4 : Me.appendError("-204", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                        Case -5 : Me.appendError("-205", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                        Case -6 : Me.appendError("-206", "row", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                    End Select
                Else
                    ' The returned key is added to data. Custom fields are saved under "PO_Detail"
                    ' against that key only when they validate again.
                    newKey = d.ReturnValue
                    data.Add("PurchaseOrderDetailKey", newKey)
                    If dataItem("CF") IsNot Nothing Then
                        If cfm.validate(dataItem("CF")) Then
                            cfm.save(dataItem("CF"), "PO_Detail", newKey, userKey)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An exception becomes a row error instead of ending the request, so the key map
                ' and budget warnings below are still built. newKey keeps its Long default of 0
                ' whenever the save threw or returned a negative value.
                Me.appendError(ex.Message & " ", "row")
            End Try
            ' The single keyMap entry pairs the key the client sent with newKey under table
            ' "lines". When newKey is 0, the old key is paired with 0.
            keyMap.Add(createMapItem(u.OverrideBlank(dataItem("PurchaseOrderDetailKey")), newKey))
            response("keyMap") = keyMap.ToArray

            ' Budget warnings are computed from the submitted project, task and item whether or
            ' not the save succeeded.
            Dim dt As DataTable = getBudgetWarnings(dataItem)
            data.Add("BudgetWarning", dt)

            Return response
        End Function

        ''' <summary>
        ''' Both keys are taken as strings, so the Long newKey from insertDetail is converted when
        ''' the item is built.
        ''' </summary>
        Private Function createMapItem(oldKey As String, newKey As String) As ASObject
            Dim item As New ASObject
            item("table") = "lines"
            item("NewKey") = newKey
            item("OldKey") = oldKey
            Return item
        End Function

        ''' <summary>
        ''' AutoCloseConnection is turned off because #items is a SQL Server temporary table. It
        ''' lives only for the connection's session, so every statement here has to run on that same
        ''' open connection.
        ''' </summary>
        Private Function getBudgetWarnings(updated As ASObject) As DataTable
            d.AutoCloseConnection = False
            Dim sql As String = "create table #items(ProjectKey int null, TaskKey int null, ItemKey int null)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            Try
                Dim projectKey As Long = u.OverrideBlank(updated("ProjectKey"), 0L)
                Dim taskKey As Long = u.OverrideBlank(updated("TaskKey"), 0L)
                Dim itemKey As Long = u.OverrideBlank(updated("ItemKey"), 0L)

                sql = "insert #items ( ProjectKey, TaskKey, ItemKey) values ( "
                ' The three keys are Long values, so they are concatenated as plain numerals. For
                ' example, project 12, task 0 and item 5 give "values ( 12, 0, 5) ".
                sql &= projectKey & ", " & taskKey & ", " & itemKey & ") "
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' spProjectOverBudgetMultiple gets no parameters here. The one #items row inserted
                ' above is what this session holds for it to use.
                dt = d.ExecuteDataTable(CommandType.StoredProcedure, "spProjectOverBudgetMultiple")
            Catch ex As Exception
                'do not do anything
            End Try

            ' The connection is closed after the Try block on both the success and failure paths.
            ' Closing it ends the session that held #items.
            d.CloseConnection()

            Return dt
        End Function
    End Class
End Namespace
