' Deletes insertion orders, and reads and saves their detail lines, for remote callers that send
' and receive ASObject maps. Each public function runs in the same order. initRequest loads the
' parameters, then checkAccess guards the purchase order key, then stored procedures run on the
' shared db object. That object's parameter list is cleared with RemoveParameters before every
' call. Errors are collected with appendError rather than thrown, and saving a line also returns a
' key map and a table of budget warnings built through a session temp table.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Global.Constants
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.BLL
Imports MELVOTRO.Constants
Imports System.Web
Imports WJAPI ' Import shared DTOs
Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
    Inherits RemoteObjectHandler
    Implements IValidation


#Region "Functions"

    ''' <summary>
    ''' Deletes one purchase order by PurchaseOrderKey after an access check with the media_editio
    ''' right; a blank key becomes 0. The header is read first to capture its number and vendor for
    ''' the event log, because the delete procedure removes that row.
    ''' </summary>
    Public Function deleteData(ByVal request As ASObject) As ASObject

        Dim key As Long
        Dim entityType As String = ""
        Dim number As String = ""
        Dim vendor As String = ""
        Dim action As String


        ' Delete the related object
        '
        If Not initRequest(request) Then Return response
        ' check to see if there is already an entry for this object
        '
        key = OverrideBlank(parms("PurchaseOrderKey"), 0L)


        ' verify access 
        If Not checkAccess("tPurchaseOrder", key, "media_editio", True) Then
            Return setResponseAccessDenied()
        End If

        ' Get this info for the log
        ' 
        ' will return an error if the row does not exist so rowcount should be
        ' either 0 or 1
        '
        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", key)


        dt = db.ExecuteDataTable("sptPurchaseOrderGet")
        ' If no header row comes back, entityType, number and vendor stay empty, so the logged
        ' action text becomes " was deleted" with no entity name.
        If db.Populated Then
            entityType = "Insertion Order"
            number = OverrideBlank(dt.Rows(0)("PurchaseOrderNumber"), "")
            vendor = OverrideBlank(dt.Rows(0)("VendorID"), "")

        End If

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", key)
        db.ExecNonQuery("sptPurchaseOrderDelete")

        ' A negative return value means the procedure refused the delete. Only -1 and -2 get
        ' messages, and any other negative value adds no error. In every negative case no
        ' attachments are removed, no event is logged and POUpdatedRTN is not called.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("This Purchase Order cannot be deleted because lines have been applied to vendor invoices")

                Case -2
                    appendError("This Purchase Order cannot be deleted because lines have been prebilled")

            End Select


        Else

            ' delete attachments
            deleteAttachments(key)

            ' With number "1001" the text becomes "Insertion Order 1001 was deleted"; with an
            ' empty number it is "Insertion Order was deleted".
            action = entityType & " was deleted"
            If number <> "" Then
                action = entityType & " " & number & " was deleted"
            End If
            LogEvent(companyKey, userKey, entityType, key, "Deleted", 0L, action, number, vendor)
            POUpdatedRTN(key, True)
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Removes every attachment listed for entity tPurchaseOrder with this key, passing each key
    ''' with the current company and user to Functions.DeleteAttachment. deleteData calls it only
    ''' after the delete procedure succeeds, so a refused delete keeps its attachments.
    ''' </summary>
    Private Sub deleteAttachments(ByVal key As Long)
        Dim dvAttachments As DataView
        Dim attachmentKey As Long
        Dim functions As New Functions


        db.RemoveParameters()
        db.AddParameter("@AssociatedEntity", "tPurchaseOrder")
        db.AddParameter("@EntityKey", key)

        dvAttachments = db.ExecuteDataView("sptAttachmentGetEntityList")

        If db.Populated Then

            For Each row In dvAttachments
                ' A null AttachmentKey becomes 0 and is still passed to DeleteAttachment.
                attachmentKey = OverrideNull(row("AttachmentKey"), 0L)
                functions.DeleteAttachment(attachmentKey, companyKey, userKey)
            Next


        End If

    End Sub


    ' retrieve PurchaseOrder detail items
    '
    Public Function getDetailData(ByVal request As ASObject) As ASObject
        ' Returns the lines of one purchase order as data("lines") and their tax rows as the
        ' "linetaxes" table. checkAccess gets no right code here, unlike deleteData and
        ' insertDetail, which both pass media_editio.
        Dim key As Long
        Dim dt As DataTable
        Dim lineList As New Collections.ArrayList
        Dim item As ASObject
        Dim dr As DataRow
        Dim cfm As New CFManager

        If Not initRequest(request) Then Return response

        key = OverrideBlank(parms("PurchaseOrderKey"), 0L)

        ' verify access 
        If Not checkAccess("tPurchaseOrder", key, , True) Then
            Return setResponseAccessDenied()
        End If
        ' get the detail items for the passed in purchase order key
        '
        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", key)
        dt = db.ExecuteDataTable("sptPurchaseOrderDetailGetList")

        For Each dr In dt.Rows
            item = New ASObject
            item = getASObjectFromDataRow(dr)
            ' Each line carries its custom field values under "CF", loaded by the row's
            ' CustomFieldKey; a null key is passed as 0.
            item("CF") = cfm.loadCF(0, OverrideNull(dr("CustomFieldKey"), 0L), False, userKey)
            lineList.Add(item)

        Next
        ' An order with no lines yields an empty array rather than a missing entry.
        data("lines") = lineList.ToArray()
        
        'Get PO Detail linetaxes
        Dim dtLineTaxes As DataTable

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", key)
        dtLineTaxes = db.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")

        addTable(dtLineTaxes, "linetaxes")

        Return setResponse()
    End Function


    ''' <summary>
    ''' Saves one detail line sent as parms("dataItem"). The same procedure runs whether or not
    ''' PurchaseOrderDetailKey is set, and its non-negative return value is taken as the line key.
    ''' Custom fields are validated before the database is touched, so an invalid set returns error
    ''' -501 without saving anything.
    ''' </summary>
    Public Function insertDetail(ByVal request As ASObject) As ASObject
        Dim key As Long
        Dim detailKey As Long
        Dim dataItem As ASObject
        Dim values As New Collections.ArrayList
        Dim cfm As New CFManager
        
        If Not initRequest(request) Then Return response
        dataItem = parms("dataItem")
        key = OverrideBlank(dataItem("PurchaseOrderKey"), 0L)


        If Not checkAccess("tPurchaseOrder", key, "media_editio", True) Then
            Return setResponseAccessDenied()
        End If


        If dataItem("CF") IsNot Nothing Then
            If Not cfm.validate(dataItem("CF")) Then
                appendError("-501", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L), "purchaseorder")
                Return response
            End If
        End If

        
        Try
            db.RemoveParameters()

            db.AddParameter("@PurchaseOrderDetailKey", DBValue(dataItem("PurchaseOrderDetailKey")))
            db.AddParameter("@PurchaseOrderKey", DBValue(key))
            db.AddParameter("@LineNumber", DBValue(dataItem("LineNumber"), 0L))
            ' Flags and amounts go through OverrideBlank with a 0 default and "" as the third
            ' argument, while optional keys such as ProjectKey go through DBValue with 0 as its
            ' second argument. The trailing number differs by field: 4 for quantity, unit cost,
            ' unit rate and billable cost, and 2 for totals, taxes, premium and commission values.
            db.AddParameter("@AdjustmentNumber", OverrideBlank(dataItem("AdjustmentNumber"), 0L, ""))
            db.AddParameter("@ProjectKey", DBValue(dataItem("ProjectKey"), 0L))
            db.AddParameter("@TaskKey", DBValue(dataItem("TaskKey"), 0L))
            db.AddParameter("@ItemKey", DBValue(dataItem("ItemKey"), 0L))
            db.AddParameter("@ClassKey", DBValue(dataItem("ClassKey"), 0L))
            db.AddParameter("@ShortDescription", DBValue(dataItem("ShortDescription")))
            db.AddParameter("@Quantity", OverrideBlank(dataItem("Quantity"), 0.0, "", 4))
            db.AddParameter("@UnitCost", OverrideBlank(dataItem("UnitCost"), 0.0, "", 4))
            db.AddParameter("@UnitDescription", DBValue(dataItem("UnitDescription")))
            db.AddParameter("@TotalCost", OverrideBlank(dataItem("TotalCost"), 0.0, "", 2))
            db.AddParameter("@UnitRate", OverrideBlank(dataItem("UnitRate"), 0.0, "", 4))
            db.AddParameter("@Billable", OverrideBlank(dataItem("Billable"), 0L, ""))
            db.AddParameter("@Markup", DBValue(dataItem("Markup")))
            db.AddParameter("@BillableCost", OverrideBlank(dataItem("BillableCost"), 0.0, "", 4))
            db.AddParameter("@LongDescription", DBValue(dataItem("LongDescription")))
            db.AddParameter("@CustomFieldKey", DBValue(dataItem("CustomFieldKey")))
            db.AddParameter("@DetailOrderDate", DBValue(dataItem("DetailOrderDate")))
            db.AddParameter("@DetailOrderEndDate", DBValue(dataItem("DetailOrderEndDate")))
            db.AddParameter("@UserDate1", DBValue(dataItem("UserDate1")))
            db.AddParameter("@UserDate2", DBValue(dataItem("UserDate2")))
            db.AddParameter("@UserDate3", DBValue(dataItem("UserDate3")))
            db.AddParameter("@UserDate4", DBValue(dataItem("UserDate4")))
            db.AddParameter("@UserDate5", DBValue(dataItem("UserDate5")))
            db.AddParameter("@UserDate6", DBValue(dataItem("UserDate6")))
            db.AddParameter("@OrderDays", DBValue(dataItem("OrderDays")))
            db.AddParameter("@OrderTime", DBValue(dataItem("OrderTime")))
            db.AddParameter("@OrderLength", DBValue(dataItem("OrderLength")))
            db.AddParameter("@Taxable", OverrideBlank(dataItem("Taxable"), 0L, ""))
            db.AddParameter("@Taxable2", OverrideBlank(dataItem("Taxable2"), 0L, ""))
            db.AddParameter("@OfficeKey", DBValue(dataItem("OfficeKey"), 0L))
            db.AddParameter("@DepartmentKey", DBValue(dataItem("DepartmentKey"), 0L))
            db.AddParameter("@Quantity1", DBValue(OverrideBlank(dataItem("Quantity1"), 0.0, "", 2)))
            db.AddParameter("@Quantity2", DBValue(OverrideBlank(dataItem("Quantity2"), 0.0, "", 2)))
            db.AddParameter("@LineType", DBValue(dataItem("LineType")))
            'added 2 12/2/2024
            db.AddParameter("@MediaPremiumKey", DBValue(dataItem("MediaPremiumKey"), 0L))
            db.AddParameter("@PremiumAmountType", DBValue(dataItem("PremiumAmountType")))
            db.AddParameter("@PremiumPct", DBValue(OverrideBlank(dataItem("PremiumPct"), 0.0, "", 2)))
            db.AddParameter("@GrossAmount", OverrideBlank(dataItem("GrossAmount"), 0.0, "", 2))
            db.AddParameter("@Commission", DBValue(OverrideBlank(dataItem("Commission"), 0.0, "", 2)))
            ' currency columns
            db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(dataItem("PCurrencyID"), "")))
            ' PExchangeRate defaults to 1.0 rather than 0 when blank, so a line sent without
            ' currency data keeps a rate that leaves amounts unchanged.
            db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(dataItem("PExchangeRate"), 1.0, "", 6), 24, 7)
            db.AddParameter("@PTotalCost", SqlDbType.Money, 16, OverrideBlank(dataItem("PTotalCost"), 0.0, "", 2), 0, 0)
            db.AddParameter("@DetailVendorKey", DBValue(OverrideBlank(dataItem("DetailVendorKey"), 0L, ""), 0L))
            'added 10/26/2020
            db.AddParameter("@Bucket", DBValue(OverrideBlank(dataItem("Bucket"), 0L, ""), 0L))
            'tax
            db.AddParameter("@SalesTaxAmount", OverrideBlank(dataItem("SalesTaxAmount"), 0.0, "", 2))
            db.AddParameter("@SalesTax1Amount", OverrideBlank(dataItem("SalesTax1Amount"), 0.0, "", 2))
            db.AddParameter("@SalesTax2Amount", OverrideBlank(dataItem("SalesTax2Amount"), 0.0, "", 2))

            db.AddParameter("@MaterialsSent", OverrideBlank(dataItem("MaterialsSent"), 0L, ""))
            db.AddParameter("@MaterialsSentDate", DBValue(dataItem("MaterialsSentDate")))

            'added 4/3/2025
            db.AddParameter("@InteractiveAdUnitName", DBValue(dataItem("InteractiveAdUnitName")))

            db.ExecNonQuery("sptPurchaseOrderDetailUpdate")
            ' Codes -1 to -5 and -7 become errors -201 to -205 and -207, tagged with the key the
            ' client sent; any other negative code adds no error. In every negative case detailKey
            ' stays 0 and no custom fields are saved.
            If db.ReturnValue < 0 Then
                ' error encountered
                Select Case (db.ReturnValue)
                    Case -1
                        appendError("-201", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -2
                        appendError("-202", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -3
                        appendError("-203", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -4
                        appendError("-204", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -5
                        appendError("-205", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -7
                        appendError("-207", "row", OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")

                End Select
            Else
                ' On success the returned key goes into data, and the custom fields are saved
                ' against entity "PO_Detail" under that key.
                detailKey = db.ReturnValue()
                data.Add("PurchaseOrderDetailKey", detailKey)
                ' insert CF data
                If dataItem("CF") IsNot Nothing Then
                    If cfm.validate(dataItem("CF")) Then
                        cfm.save(dataItem("CF"), "PO_Detail", detailKey, userKey)
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception is recorded and execution continues, so the key map and the budget
            ' warnings are still built, with NewKey "0".
            appendError(ex.Message + " ")

        End Try


        ' The key map links the key the client sent to the key the database returned. For example,
        ' a line sent with key 0 and saved as 5120 gives OldKey "0" and NewKey "5120". The entry
        ' is filed under table "lines", the same name getDetailData uses.
        values.Add(createMapItem(OverrideBlank(dataItem("PurchaseOrderDetailKey")), CStr(detailKey)))
        response("keyMap") = values.ToArray()

        ' check budget warnings
        Dim dt As DataTable = getBudgetWarnings(dataItem)
        ' This is Nothing if the budget query fails, and its error is recorded in the response.
        data.Add("BudgetWarning", dt)


        Return response
    End Function

    ''' <summary>
    ''' Builds one key-map entry; both keys are passed and stored as strings.
    ''' </summary>
    Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
        Dim map As New ASObject

        map("table") = "lines"
        map("NewKey") = newKey
        map("OldKey") = oldKey

        Return map

    End Function

 

    ''' <summary>
    ''' Checks the saved line's project, task and item by putting one row into the session temp
    ''' table #items and then running spProjectOverBudgetMultiple. AutoCloseConnection is turned off
    ''' so that the create, the insert and the procedure call share one connection. A SQL Server
    ''' #temp table is visible only within the session that created it.
    ''' </summary>
    Private Function getBudgetWarnings(ByVal updated As ASObject) As DataTable
        db.AutoCloseConnection = False ' don't close connection after db execution
        Dim sql As String = "create table #items(" & _
        "ProjectKey int null, " & _
        "TaskKey int null, " & _
        "ItemKey int null)"
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sql, True)

        ' dt is cleared first so that a failure inside the try block returns Nothing rather than a
        ' table left over from an earlier call.
        dt = Nothing
        Try

            ' Blank keys become 0. For example, ProjectKey 12 with no task or item inserts the row
            ' (12, 0, 0).
            Dim projectkey As Long = OverrideBlank(updated("ProjectKey"), 0L)
            Dim taskkey As Long = OverrideBlank(updated("TaskKey"), 0L)
            Dim itemkey As Long = OverrideBlank(updated("ItemKey"), 0L)
            sql = "insert #items ( ProjectKey, TaskKey, ItemKey) values ( "
            sql &= projectkey & ", " & taskkey & ", " & itemkey & ") "
            db.ExecNonQuery(CommandType.Text, sql, True)
            dt = db.ExecuteDataTable(CommandType.StoredProcedure, "spProjectOverBudgetMultiple")
        Catch ex As Exception
            appendError(ex.Message + " ")
        End Try
        ' The connection is closed after the try block, on success and failure alike, ending the
        ' shared session that the three commands used.
        db.CloseConnection()
        getBudgetWarnings = dt
    End Function

#End Region

End Class
End Namespace
