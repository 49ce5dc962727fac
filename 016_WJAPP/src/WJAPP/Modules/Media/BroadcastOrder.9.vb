' Remote handlers for broadcast order lines: replacing a line's tax records, listing unused taxes,
' loading custom field sets, looking up vendors and media, listing recent orders, and closing or
' reopening lines and spots. Each public handler first calls initRequest and returns the shared
' response unchanged if it fails, reads its inputs from parms, and writes results into data,
' response or tables added through addTable. All database work goes through the shared db object,
' and RemoveParameters is called before each command so that a command carries only its own
' parameters. The close and reopen handlers share one order of steps: change the state through a
' stored procedure, re-read the line and its order, log an event, call POUpdatedRTN, then report
' the order's Closed flag and the line's billed amount.
Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic
Imports System.Web
Imports GALTEVIO.Common.Utilities
Imports GALTEVIO.Framework.CommonFunctions
Imports GALTEVIO.Framework
Imports System.Drawing.Printing

Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Purcase Order - Line Details"

    ''' <summary>
    ''' Replaces the tax rows of one detail line. It deletes every tax row for the line's detail
    ''' key, inserts only those lineTaxes entries whose PurchaseOrderDetailKey matches that key,
    ''' then sends the line's own summary amounts to sptPurchaseOrderDetailUpdateTaxes. For example,
    ''' with a line key of 12 and entries for keys 12, 12 and 15, two rows are inserted and the
    ''' third entry is skipped.
    ''' </summary>
    Private Function updateTaxes(ByVal line As ASObject, ByVal lineTaxes As Array) As Boolean
        ' A missing or blank key becomes 0, so the delete and the update then target detail key 0.
        Dim purchaseOrderDetailKey As Long = OverrideBlank(line("PurchaseOrderDetailKey"), CLng(0), "")
        Dim purchaseOrderKey As Long = OverrideBlank(line("PurchaseOrderKey"), CLng(0), "")

        Dim sql As String = ""

        'delete old tax records
        sql = "DELETE tPurchaseOrderDetailTax WHERE PurchaseOrderDetailKey = " & purchaseOrderDetailKey
        db.RemoveParameters()
        ' The delete runs before any insert, so saving a line again does not duplicate its tax
        ' rows; when lineTaxes is empty or holds no matching entry, the line ends up with no tax
        ' rows.
        db.ExecNonQuery(CommandType.Text, sql, True)

        'insert tax records

        Dim salesTaxKey As Long
        Dim salesTaxAmount As Double
        Dim tax1Amount As Double
        Dim tax2Amount As Double
        ' Elements are read late bound by field name, so each entry must expose SalesTaxKey,
        ' SalesTaxAmount and PurchaseOrderDetailKey.
        For Each taxFld As Object In lineTaxes
            salesTaxKey = OverrideBlank(taxFld("SalesTaxKey"), CLng(0), "")
            salesTaxAmount = OverrideBlank(taxFld("SalesTaxAmount"), CDbl(0), "", 2)

            ' Entries may belong to several lines at once; only those for this line are saved.
            If purchaseOrderDetailKey = OverrideBlank(taxFld("PurchaseOrderDetailKey"), CLng(0), "") Then
                'save the record
                db.RemoveParameters()
                db.AddParameter("@PurchaseOrderDetailKey", purchaseOrderDetailKey)
                db.AddParameter("@SalesTaxKey", salesTaxKey)
                ' Amounts are sent as Money, the same type used for the summary amounts below.
                db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
                db.ExecNonQuery("sptPurchaseOrderDetailTaxInsert")
            End If

        Next

        'update specific taxes - for downstream processes

        'sptPurchaseOrderDetailUpdateTaxes
        salesTaxAmount = OverrideBlank(line("SalesTaxAmount"), CDbl(0), "", 2)
        ' The total and the two specific tax amounts come from the line object as sent, not from a
        ' sum of the rows inserted above.
        tax1Amount = OverrideBlank(line("SalesTax1Amount"), CDbl(0), "", 2)
        tax2Amount = OverrideBlank(line("SalesTax2Amount"), CDbl(0), "", 2)
        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", purchaseOrderDetailKey)
        db.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
        db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
        db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, tax1Amount)
        db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, tax2Amount)
        db.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")

    End Function

    ''' <summary>
    ''' Entry point for saving a line's taxes: takes the line from parms "dataItem" and its tax
    ''' entries from "lineTaxes", then delegates to the private overload. It returns response
    ''' directly rather than going through setResponse.
    ''' </summary>
    Public Function updateTaxes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim line As ASObject
        Dim lineTaxes As Array
        line = parms("dataItem")
        lineTaxes = parms("lineTaxes")

        updateTaxes(line, lineTaxes)

        Return response
    End Function

    ''' <summary>
    ''' Lists the active sales taxes of the current company that have no AvalaraRegionKey and are
    ''' not already in use on this order or line, for the caller to offer as taxes to add. The
    ''' result goes to the table "newlinetaxes", sorted by SalesTaxName.
    ''' </summary>
    Public Function getOtherTaxes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim dataItem As ASObject = parms("dataItem")
        Dim purchaseOrderKey As Long = OverrideBlank(dataItem("PurchaseOrderKey"), CLng(0), "")

        ' Access is checked on the order key before any tax data is read.
        If (Not checkAccess("tPurchaseOrder", purchaseOrderKey)) Then Return setResponseAccessDenied()

        Dim purchaseOrderDetailKey As Long = OverrideBlank(dataItem("PurchaseOrderDetailKey"), CLng(0), "")

        Dim sql As String = "select * from tSalesTax (nolock) where CompanyKey = " & companyKey & " And Active = 1 and AvalaraRegionKey IS NULL " & vbCrLf
        ' isnull(...,0) keeps NULL out of the NOT IN lists; in SQL, a NULL in a NOT IN subquery
        ' makes the test unknown and would filter out every tax. This line and the next exclude
        ' the order header's first and second tax keys.
        sql &= "And SalesTaxKey Not in (select isnull(SalesTaxKey,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = " & purchaseOrderKey & " )" & vbCrLf
        sql &= "And SalesTaxKey Not in (select isnull(SalesTax2Key,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = " & purchaseOrderKey & " )" & vbCrLf
        ' For a new line with detail key 0 this subquery finds no rows, so only the header taxes
        ' are excluded.
        sql &= "And SalesTaxKey Not in (select isnull(SalesTaxKey,0) from tPurchaseOrderDetailTax (nolock) where PurchaseOrderDetailKey = " & purchaseOrderDetailKey & " )" & vbCrLf
        sql &= "order by SalesTaxName "

        addTable(db.ExecuteDataTable(CommandType.Text, sql), "newlinetaxes")

        Return response
    End Function

    ' The Purchase Order header field set can vary based on the Type chosen.
    Public Function getPOTypeCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' A missing or zero type key skips the lookup, so both field set keys stay 0 and loadCF is
        ' called with key 0.
        Dim purchaseOrderTypeKey As Long = OverrideBlank(parms("purchaseOrderTypeKey"), CLng(0), "")

        Dim headerFieldSetKey As Long
        Dim detailFieldSetKey As Long
        Dim detailFieldSetName As String = ""
        If purchaseOrderTypeKey > 0 Then
            db.RemoveParameters()
            db.AddParameter("@PurchaseOrderTypeKey", purchaseOrderTypeKey)
            Dim row As DataRow = db.ExecuteDataRow("sptPurchaseOrderTypeGet")
            ' When the type has no row, the keys stay 0 and the detail field set name stays empty.
            If db.Populated Then
                headerFieldSetKey = OverrideNull(row("HeaderFieldSetKey"), CLng(0))
                detailFieldSetKey = OverrideNull(row("DetailFieldSetKey"), CLng(0))
                detailFieldSetName = OverrideNull(row("DetailFieldSetName"), "")
            End If
        End If

        Dim cf As New GALTEVIO.Framework.CFManager
        ' The header and detail field sets are both loaded with True as the third argument, the
        ' same flag getLineTypeCF passes when requiredOnly is 1.
        data("CF") = cf.loadCF(headerFieldSetKey, 0, True, userKey)
        data("CF_Detail") = cf.loadCF(detailFieldSetKey, 0, True, userKey)
        data("HeaderFieldSetKey") = headerFieldSetKey
        data("DetailFieldSetKey") = detailFieldSetKey
        data("DetailFieldSetName") = detailFieldSetName

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads the custom fields of one field set into data("CF"). Only a requiredOnly value of
    ''' exactly 1 passes True to loadCF; 0, a missing value or any other number passes False.
    ''' </summary>
    Public Function getLineTypeCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fieldsetKey As Long = OverrideBlank(parms("fieldsetKey"), CLng(0), "")
        Dim requiredOnly As Long = OverrideBlank(parms("requiredOnly"), CLng(0), "")

        Dim cf As New GALTEVIO.Framework.CFManager
        If (requiredOnly = 1) Then
            data("CF") = cf.loadCF(fieldsetKey, 0, True, userKey)
        Else
            data("CF") = cf.loadCF(fieldsetKey, 0, False, userKey)

        End If

        Return setResponse()
    End Function

    ' Stable

    Public Function getVendor(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' The company row is placed straight on response("companyRow"), not inside data.
        Dim vendorKey As Long = OverrideBlank(parms("VendorKey"), CLng(0), "")

        Dim row As DataRow = GetCompanyRow(vendorKey)

        response("companyRow") = row

        Return setResponse()

    End Function

    'vendorID is ID - aka UiD
    Public Function getVendorDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim vendorID As String = OverrideBlank(parms("vendorID"))
        Dim vendorKey As Long = OverrideBlank(parms("vendorKey"), CLng(0), "")
        ' checkAccess receives the key as it was passed, before any lookup by ID.
        If (Not checkAccess("tCompany", vendorKey)) Then Return setResponseAccessDenied()

        Dim contacts As ASObject = Nothing

        ' With neither a key nor an ID there is nothing to look up, so only an error is recorded.
        If vendorKey = 0 And vendorID.Length = 0 Then
            appendError("A vendor id is required")
        Else

            If vendorKey = 0 Then
                ' ValidVendor returns 0 when the ID does not match a vendor of the current
                ' company, which the next check reports as invalid.
                vendorKey = ValidVendor(companyKey, vendorID)
            End If

            If vendorKey = 0 Then
                appendError("The vendor id is not valid")
            Else
                ' Contacts come from a separate Lookup.contact call made with a new request for
                ' the same company and user, searching billing contacts restricted to this vendor.
                Dim req As New RemoteObjectRequest(companyKey, userKey)
                Dim lookup As New Lookup
                req.addParam("searchMode", "billingContacts")
                req.addParam("restictCompanyKey", vendorKey)
                contacts = lookup.contact(req)
            End If
        End If

        ' Any error recorded above skips all output, so the caller receives the errors without a
        ' company row or addresses.
        If Not errorsExist Then
            response("companyRow") = GetCompanyRow(vendorKey)
            If Not contacts Is Nothing Then
                ' Only the "table" part of the lookup's data is copied, under data
                ' "vendorContacts".
                response("data")("vendorContacts") = contacts("data")("table")
            End If

            ' Null Entity, EntityKey and AddressKey leave those filters open, so the list holds
            ' every active address of the vendor.
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", vendorKey)
            db.AddParameter("@Entity", DBNull.Value)
            db.AddParameter("@EntityKey", DBNull.Value)
            db.AddParameter("@Active", 1)
            db.AddParameter("@AddressKey", DBNull.Value)
            addTable(db.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one company media record by key and returns it as data "vendor". Only the first row of
    ''' the result is used; when there are no rows, Nothing is passed to getASObjectFromDataRow.
    ''' </summary>
    Public Function getCompanyMedia(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim dt As New ASObject

        Dim companyMediaKey As Long = OverrideBlank(parms("CompanyMediaKey"), CLng(0), "")

        db.RemoveParameters()
        db.AddParameter("@CompanyMediaKey", companyMediaKey)
        Dim dtMedia As DataTable = db.ExecuteDataTable("sptCompanyMediaGet")

        Dim rowMedia As DataRow = Nothing

        If dtMedia.Rows.Count > 0 Then
            rowMedia = dtMedia.Rows(0)
        End If

        dt = getASObjectFromDataRow(rowMedia, False)

        data.Add("vendor", dt)

        Return response
    End Function

    Public Function getRecentPOList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' With no keys supplied the default "0" is used, which the overload turns into a list that
        ' matches no order.
        Dim recentPOKeys As String = OverrideBlank(parms("recentPOKeys"), "0")

        ' dt is not declared here; it is a member of the class, which the overload also assigns.
        dt = getRecentPOList(recentPOKeys)

        addTable(dt, "recentpos")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the recent order list for a comma-separated key string. Each entry is trimmed and
    ''' kept only if it parses as a Long, then written back as a plain number; for example "15, abc,
    ''' 7" becomes "15,7". If nothing valid remains, "0" is used so the IN list is never empty,
    ''' since an empty IN () is a SQL syntax error.
    ''' </summary>
    Public Function getRecentPOList(ByVal recentPOKeys As String) As DataTable
        Dim safeKeys As New List(Of String)
        If recentPOKeys IsNot Nothing Then
            For Each key As String In recentPOKeys.Split(","c)
                Dim parsedKey As Long
                If Long.TryParse(key.Trim(), parsedKey) Then safeKeys.Add(parsedKey.ToString())
            Next
        End If
        If safeKeys.Count = 0 Then safeKeys.Add("0")

        Dim sql As String = "select po.PurchaseOrderKey, po.PurchaseOrderNumber, po.PurchaseOrderTotal " & vbCrLf
        sql &= " ,c.CompanyName " & vbCrLf
        ' Joins project number and name with a space: number P100 with no name gives "P100 ", a
        ' name with no number gives the name alone, and both missing give an empty string.
        sql &= " ,isnull(p.ProjectNumber + ' ', '') + isnull(p.ProjectName, '')  as ProjectFullName " & vbCrLf
        sql &= " ,i.ItemName " & vbCrLf
        sql &= " from tPurchaseOrder po (nolock) " & vbCrLf
        ' The inner join means an order whose vendor has no tCompany row is left out of the list.
        sql &= " inner join tCompany c (nolock) on po.VendorKey = c.CompanyKey " & vbCrLf
        sql &= " left outer join tProject p (nolock) on po.ProjectKey = p.ProjectKey " & vbCrLf

        ' Picks the lowest detail key of each order so that every order yields at most one row,
        ' showing the item of that first line. Orders with no lines still appear, with a null
        ' ItemName, because every join from here on is an outer join.
        sql &= " left outer join ( " & vbCrLf
        sql &= "     select pod.PurchaseOrderKey " & vbCrLf
        sql &= "     ,min(pod.PurchaseOrderDetailKey) as PurchaseOrderDetailKey " & vbCrLf
        sql &= "     from tPurchaseOrderDetail pod (nolock)" & vbCrLf
        sql &= "     group by pod.PurchaseOrderKey " & vbCrLf
        sql &= "  ) as detail on detail.PurchaseOrderKey = po.PurchaseOrderKey " & vbCrLf
        sql &= " left outer join tPurchaseOrderDetail pod2 (nolock) on detail.PurchaseOrderDetailKey = pod2.PurchaseOrderDetailKey " & vbCrLf
        sql &= " left outer join tItem i (nolock) on pod2.ItemKey = i.ItemKey " & vbCrLf

        sql &= " where po.PurchaseOrderKey in (" & String.Join(",", safeKeys) & ") " & vbCrLf
        ' Newest orders, by key, come first.
        sql &= " order by po.PurchaseOrderKey desc "

        db.RemoveParameters()
        dt = db.ExecuteDataTable(CommandType.Text, sql)

        Return dt
    End Function

    ''' <summary>
    ''' Closes one detail line through sptPurchaseOrderDetailChangeClose with Closed set to 1,
    ''' returning any voucher key it produces along with the order's state after the change.
    ''' </summary>
    Public Function closeLine(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), ""))
        db.AddParameter("@Closed", 1)
        db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
        ' A null output parameter is reported as 0.
        data("VoucherKey") = OverrideNull(db.GetParameterValue("@VoucherKey"), CLng(0))

        db.RemoveParameters()
        ' The line and its order are read after the procedure has run, so the reported Closed flag
        ' and AmountBilled reflect the state after the change; Closed here is the order header's
        ' flag, not the line's.
        Dim sql As String = "select po.Closed "
        sql &= " , po.POKind "
        sql &= " , po.PurchaseOrderKey "
        sql &= " , po.PurchaseOrderNumber "
        sql &= " , pod.LineNumber "
        sql &= " , pod.AmountBilled "
        sql &= " from tPurchaseOrder po (nolock) "
        sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
        sql &= " where pod.PurchaseOrderDetailKey = " & OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")
        Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, sql)

        Dim closed As Integer
        Dim kind As Integer
        Dim lineNumber As Long
        Dim purchaseOrderKey As Long
        Dim purchaseOrderNumber As String = ""
        Dim amountBilled As Double

        ' When no row comes back, the order key stays 0 and the number stays empty, yet the event
        ' is still logged and POUpdatedRTN still runs with those values.
        If db.Populated Then
            closed = OverrideNull(row("Closed"), CLng(0))
            kind = OverrideNull(row("POKind"), CLng(0))
            lineNumber = OverrideNull(row("LineNumber"), CLng(0))
            purchaseOrderKey = OverrideNull(row("PurchaseOrderKey"), CLng(0))
            purchaseOrderNumber = OverrideNull(row("PurchaseOrderNumber"), "")
            amountBilled = OverrideNull(row("AmountBilled"), CDbl(0), 2)
        End If

        LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Line Closed", 0, "Broadcast Order " & purchaseOrderNumber & " line " & lineNumber & " was closed.", purchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        data("POClosed") = closed
        data("AmountBilled") = amountBilled

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reopens one detail line through the same procedure as closeLine, with Closed set to 0, then
    ''' re-reads, logs and notifies in the same order. The voucher output parameter is declared, but
    ''' its value is not returned to the caller.
    ''' </summary>
    Public Function reopenLine(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), ""))
        db.AddParameter("@Closed", 0)
        db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

        db.RemoveParameters()
        Dim sql As String = "select po.Closed "
        sql &= " , po.POKind "
        sql &= " , po.PurchaseOrderKey "
        sql &= " , po.PurchaseOrderNumber "
        sql &= " , pod.LineNumber "
        sql &= " , pod.AmountBilled "
        sql &= " from tPurchaseOrder po (nolock) "
        sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
        sql &= " where pod.PurchaseOrderDetailKey = " & OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")
        Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, sql)

        Dim closed As Integer
        Dim kind As Integer
        Dim lineNumber As Long
        Dim purchaseOrderKey As Long
        Dim purchaseOrderNumber As String = ""
        Dim amountBilled As Double

        If db.Populated Then
            closed = OverrideNull(row("Closed"), CLng(0))
            kind = OverrideNull(row("POKind"), CLng(0))
            lineNumber = OverrideNull(row("LineNumber"), CLng(0))
            purchaseOrderKey = OverrideNull(row("PurchaseOrderKey"), CLng(0))
            purchaseOrderNumber = OverrideNull(row("PurchaseOrderNumber"), "")
            amountBilled = OverrideNull(row("AmountBilled"), CDbl(0), 2)
        End If

        LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Line Reopened", 0, "Broadcast Order " & purchaseOrderNumber & " line " & lineNumber & " was reopened.", purchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        data("POClosed") = closed
        data("AmountBilled") = amountBilled

        Return setResponse()

    End Function

    ''' <summary>
    ''' Closes one spot in two procedure calls: first it flags the spot closed, then it runs
    ''' sptPurchaseOrderCompleteAccrual for the same detail key and returns the voucher key that
    ''' call produces.
    ''' </summary>
    Public Function closeSpot(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), ""))
        db.AddParameter("@Closed", 1)
        db.ExecNonQuery("sptPurchaseOrderSpotChangeClose")

        db.RemoveParameters()
        ' The order key is sent as NULL, so only the detail key identifies what the accrual call
        ' processes.
        db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, DBNull.Value)
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), ""))
        db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptPurchaseOrderCompleteAccrual")
        data("VoucherKey") = OverrideNull(db.GetParameterValue("@VoucherKey"), CLng(0))

        db.RemoveParameters()
        Dim sql As String = "select po.Closed "
        sql &= " , po.POKind "
        sql &= " , po.PurchaseOrderKey "
        sql &= " , po.PurchaseOrderNumber "
        sql &= " , pod.LineNumber "
        sql &= " , pod.AmountBilled "
        ' DetailOrderDate is also read here, to name the spot in the log message.
        sql &= " , pod.DetailOrderDate "
        sql &= " from tPurchaseOrder po (nolock) "
        sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
        sql &= " where pod.PurchaseOrderDetailKey = " & OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")
        Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, sql)

        Dim closed As Integer
        Dim kind As Integer
        Dim lineNumber As Long
        Dim purchaseOrderKey As Long
        Dim purchaseOrderNumber As String = ""
        Dim amountBilled As Double
        Dim lineLabel As String = ""

        If db.Populated Then
            closed = OverrideNull(row("Closed"), CLng(0))
            kind = OverrideNull(row("POKind"), CLng(0))
            lineNumber = OverrideNull(row("LineNumber"), CLng(0))
            purchaseOrderKey = OverrideNull(row("PurchaseOrderKey"), CLng(0))
            purchaseOrderNumber = OverrideNull(row("PurchaseOrderNumber"), "")
            amountBilled = OverrideNull(row("AmountBilled"), CDbl(0), 2)
            lineLabel = OverrideNull(row("DetailOrderDate"), "")
        End If

        LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Spot Closed", 0, "Broadcast Order " & purchaseOrderNumber & " line " & lineNumber & " " & lineLabel & " was closed.", purchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        data("POClosed") = closed
        data("AmountBilled") = amountBilled
        ' The detail key is echoed back so the caller can match the response to the spot it
        ' closed.
        data("PurchaseOrderDetailKey") = OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reopens one spot through sptPurchaseOrderSpotChangeClose with Closed set to 0. Unlike
    ''' closeSpot, it makes no accrual call and returns no voucher key; the re-read, log and notify
    ''' steps are otherwise the same.
    ''' </summary>
    Public Function openSpot(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), ""))
        db.AddParameter("@Closed", 0)
        db.ExecNonQuery("sptPurchaseOrderSpotChangeClose")

        db.RemoveParameters()
        Dim sql As String = "select po.Closed "
        sql &= " , po.POKind "
        sql &= " , po.PurchaseOrderKey "
        sql &= " , po.PurchaseOrderNumber "
        sql &= " , pod.LineNumber "
        sql &= " , pod.AmountBilled "
        sql &= " , pod.DetailOrderDate "
        sql &= " from tPurchaseOrder po (nolock) "
        sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
        sql &= " where pod.PurchaseOrderDetailKey = " & OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")
        Dim row As DataRow = db.ExecuteDataRow(CommandType.Text, sql)

        Dim closed As Integer
        Dim kind As Integer
        Dim lineNumber As Long
        Dim purchaseOrderKey As Long
        Dim purchaseOrderNumber As String = ""
        Dim amountBilled As Double
        Dim lineLabel As String = ""

        If db.Populated Then
            closed = OverrideNull(row("Closed"), CLng(0))
            kind = OverrideNull(row("POKind"), CLng(0))
            lineNumber = OverrideNull(row("LineNumber"), CLng(0))
            purchaseOrderKey = OverrideNull(row("PurchaseOrderKey"), CLng(0))
            purchaseOrderNumber = OverrideNull(row("PurchaseOrderNumber"), "")
            amountBilled = OverrideNull(row("AmountBilled"), CDbl(0), 2)
            lineLabel = OverrideNull(row("DetailOrderDate"), "")
        End If

        ' The event is logged as "Spot Reopened", with the same message layout as closeSpot.
        LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Spot Reopened", 0, "Broadcast Order " & purchaseOrderNumber & " line " & lineNumber & " " & lineLabel & " was reopened.", purchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        data("POClosed") = closed
        data("AmountBilled") = amountBilled
        data("PurchaseOrderDetailKey") = OverrideBlank(parms("PurchaseOrderDetailKey"), CLng(0), "")

        Return setResponse()

    End Function

#End Region

End Class
End Namespace
