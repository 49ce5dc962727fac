' Server-side handlers for purchase order lines and the lookups an order screen needs. Each public
' method takes a request object and returns early with response when initRequest fails. Otherwise
' it reads its inputs from parms, runs SQL text or stored procedures, and puts results into data,
' response or named tables before returning setResponse. Closing, reopening and prebilling a line
' share one sequence: run the change procedure, read the order and line back, write an event with
' LogEvent, call POUpdatedRTN with the order key, then return status fields. RemoveParameters is
' called before every command, so parameters from a previous command never carry over to the next
' one.
Imports GALTEVIO.Framework
Imports melvoTro.VBHelpers
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing

    Partial Public Class PurchaseOrder
        Inherits RemoteObjectHandler
        Implements IValidation

        Private Function updateTaxes(ByVal line As ASObject, ByVal lineTaxes As Array) As Boolean

            ' podKey both scopes the delete and filters which lineTaxes entries are inserted, so
            ' it has to identify the line being saved.
            Dim podKey As Int64 = u.OverrideBlank(line("PurchaseOrderDetailKey"), 0)
            Dim poKey As Int64 = u.OverrideBlank(line("PurchaseOrderKey"), 0)
            Dim cmd As String = ""

            '' need to delete
            d.RemoveParameters()
            d.AddParameter("@podKey", podKey)
            cmd = "DELETE tPurchaseOrderDetailTax WHERE PurchaseOrderDetailKey = @podKey"
            d.ExecNonQuery(CommandType.Text, cmd, True)

            Dim salesTaxKey As Int64
            Dim salesTaxAmount As Double

            For Each o In lineTaxes

                salesTaxKey = u.OverrideBlank(o("SalesTaxKey"), 0)
                salesTaxAmount = u.OverrideBlank(o("SalesTaxAmount"), 0, "", 2)

                ' This match is what lets lineTaxes hold entries for several lines while only this
                ' line's rows are written.
                If podKey = u.OverrideBlank(o("PurchaseOrderDetailKey"), 0) Then
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", podKey)
                    d.AddParameter("@SalesTaxKey", salesTaxKey)
                    ' Only the amount is typed as Money; the keys are passed without an explicit
                    ' type.
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
                    d.ExecNonQuery("sptPurchaseOrderDetailTaxInsert")
                End If

            Next

            ' The three totals come from the line object and are not summed from lineTaxes. The
            ' client must therefore send totals that agree with the rows just inserted.
            salesTaxAmount = u.OverrideBlank(line("SalesTaxAmount"), 0, "", 2)
            Dim salesTax1Amount As Double = u.OverrideBlank(line("SalesTax1Amount"), 0, "", 2)
            Dim salesTax2Amount As Double = u.OverrideBlank(line("SalesTax2Amount"), 0, "", 2)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", podKey)
            d.AddParameter("@PurchaseOrderKey", poKey)
            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, salesTax1Amount)
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, salesTax2Amount)
            d.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")

        End Function

        ''' <summary>
        ''' Public entry point. It reads the line from dataItem and the tax entries from lineTaxes,
        ''' then delegates to the private overload above. No new values are added to the response.
        ''' </summary>
        Public Function updateTaxes(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim line As ASObject = parms("dataItem")
            Dim lineTaxes As Array = parms("lineTaxes")

            updateTaxes(line, lineTaxes)

            Return response
        End Function
        ''' <summary>
        ''' Lists the active company sales taxes that can still be added to a line, returned as
        ''' table newlinetaxes sorted by name. It excludes taxes with a region key set, taxes
        ''' already used as the order's SalesTaxKey or SalesTax2Key, and taxes already attached to
        ''' this line.
        ''' </summary>
        Public Function getOtherTaxes(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim line As ASObject = parms("dataItem")
            Dim poKey As Int64 = u.OverrideBlank(line("PurchaseOrderKey"), 0)

            ' Access is checked against the order key before any query runs.
            If Not checkAccess("tPurchaseOrder", poKey) Then
                Return setResponseAccessDenied()
            End If

            Dim podKey As Int64 = u.OverrideBlank(line("PurchaseOrderDetailKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@companyKey", companyKey)
            d.AddParameter("@purchaseOrderKey", poKey)
            d.AddParameter("@purchaseOrderDetailKey", podKey)

            Dim cmd As String = "Select * from tSalesTax (nolock) where CompanyKey = @companyKey and Active = 1 and AvalaraRegionKey IS NULL "
            ' The isnull(...,0) in each subquery keeps NULL out of the NOT IN lists. In SQL a NULL
            ' in a NOT IN list makes the test unknown for every row, so an order with no second
            ' tax would otherwise return nothing.
            cmd += vbCrLf + "And SalesTaxKey Not In (Select isnull(SalesTaxKey,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = @purchaseOrderKey )"
            cmd += vbCrLf + "And SalesTaxKey Not In (Select isnull(SalesTax2Key,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = @purchaseOrderKey )"
            cmd += vbCrLf + "And SalesTaxKey Not In (Select isnull(SalesTaxKey,0) from tPurchaseOrderDetailTax (nolock) where PurchaseOrderDetailKey = @purchaseOrderDetailKey )"
            cmd += vbCrLf + "order by SalesTaxName"

            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, cmd)
            addTable(dt, "newlinetaxes")
            Return response

        End Function

        ''' <summary>
        ''' Finds the header and detail field sets of a purchase order type, then loads both custom
        ''' field definitions with the same True flag that getLineTypeCF passes for requiredOnly 1.
        ''' If the type key is not positive or no row comes back, both keys stay 0, the name stays
        ''' "", and loadCF is still called with 0.
        ''' </summary>
        Public Function getPOTypeCF(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim poTypeKey As Int64 = u.OverrideBlank(parms("purchaseOrderTypeKey"), 0)
            Dim headerFieldSetKey As Int64
            Dim detailFieldSetKey As Int64
            Dim detailFieldSetName As String = ""

            If poTypeKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderTypeKey", poTypeKey)
                Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")

                ' dr is read only when Populated is set, so a missing type leaves the defaults in
                ' place.
                If d.Populated Then
                    headerFieldSetKey = u.OverrideNull(dr("HeaderFieldSetKey"), 0)
                    detailFieldSetKey = u.OverrideNull(dr("DetailFieldSetKey"), 0)
                    detailFieldSetName = u.OverrideNull(dr("DetailFieldSetName"), "")
                End If
            End If

            Dim cf As CFManager = New CFManager
            data("CF") = cf.loadCF(headerFieldSetKey, , True, userKey)
            data("CF_Detail") = cf.loadCF(detailFieldSetKey, , True, userKey)
            data("HeaderFieldSetKey") = headerFieldSetKey
            data("DetailFieldSetKey") = detailFieldSetKey
            data("DetailFieldSetName") = detailFieldSetName
            Return setResponse()

        End Function
        ''' <summary>
        ''' Loads one field set's custom fields. A requiredOnly value of 1 passes True as loadCF's
        ''' third argument, and any other value passes False.
        ''' </summary>
        Public Function getLineTypeCF(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim fieldsetKey As Int64 = u.OverrideBlank(parms("fieldsetKey"), 0)
            Dim requiredOnly As Int64 = u.OverrideBlank(parms("requiredOnly"), 0)

            Dim cf As CFManager = New CFManager
            If requiredOnly = 1 Then
                data("CF") = cf.loadCF(fieldsetKey, , True, userKey)
            Else
                data("CF") = cf.loadCF(fieldsetKey, , False, userKey)
            End If

            Return setResponse()

        End Function
        ''' <summary>
        ''' Returns the vendor's company row under response("companyRow") rather than under data.
        ''' The local named companyKey holds the vendor key here, not the signed-in company's key.
        ''' </summary>
        Public Function getVendor(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim companyKey As Int64 = u.OverrideBlank(parms("VendorKey"), 0)

            Dim dr As DataRow = f.GetCompanyRow(companyKey)
            response("companyRow") = dr

            Return setResponse()

        End Function
        ''' <summary>
        ''' Accepts either a vendor key or a vendor ID. When the key is 0, the ID is resolved with
        ''' ValidVendor against the current company. On success the response gets the vendor's
        ''' company row, its billing contacts from Lookup.contact and its addresses from
        ''' sptAddressGetList. Problems are recorded with appendError, and errorsExist decides
        ''' whether the response is built.
        ''' </summary>
        Public Function getVendorDetails(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim vendorID As String = u.OverrideBlank(parms("vendorID"))
            Dim vendorKey As Int64 = u.OverrideBlank(parms("vendorKey"), 0)
            ' This check uses the key as sent. When only an ID is sent, it runs with key 0, before
            ' the ID is resolved below.
            If Not checkAccess("tCompany", vendorKey) Then Return setResponseAccessDenied()
            Dim contactasobject As ASObject = Nothing

            ' An error is recorded only when both the key is 0 and the ID is empty.
            If vendorKey = 0 And vendorID.Length = 0 Then
                appendError("A vendor id Is required")
            Else

                If vendorKey = 0 Then
                    ' did we pass an id instead of a key?
                    vendorKey = f.ValidVendor(companyKey, vendorID, 1, -1)
                End If

                ' A ValidVendor result of 0 is treated as an unknown ID.
                If vendorKey = 0 Then
                    appendError("The vendor id Is Not valid")
                Else
                    ' The contact lookup gets a fresh request object built from the current
                    ' company and user keys. The searchMode and restictCompanyKey parameter names
                    ' are passed exactly as written.
                    Dim rr As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                    Dim l As GALTEVIO.Framework.CommonFunctions.Lookup = New GALTEVIO.Framework.CommonFunctions.Lookup
                    rr.addParam("searchMode", "billingContacts")
                    rr.addParam("restictCompanyKey", vendorKey)
                    contactasobject = l.contact(rr)
                End If

            End If

            If Not errorsExist Then
                response("companyRow") = f.GetCompanyRow(vendorKey)
                ' The contact table is copied from the lookup's data("table") into this response's
                ' data under vendorContacts, and only when a lookup actually ran.
                If Not contactasobject Is Nothing Then response("data")("vendorContacts") = contactasobject("data")("table")

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", vendorKey)
                ' Only Active is given a value (1). CompanyKey carries the vendor, and the other
                ' filters are sent as database nulls.
                d.AddParameter("@Entity", DBNull.Value)
                d.AddParameter("@EntityKey", DBNull.Value)
                d.AddParameter("@Active", 1)
                d.AddParameter("@AddressKey", DBNull.Value)
                addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")
            End If

            Return setResponse()

        End Function
        ''' <summary>
        ''' Takes the comma-separated key string from recentPOKeys, using "0" when none is sent, and
        ''' returns the rows as table recentpos.
        ''' </summary>
        Public Function getRecentPOList(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim recentPOKeys As String = u.OverrideBlank(parms("recentPOKeys"), "0")

            Dim dt As DataTable = getRecentPOList(recentPOKeys)

            addTable(dt, "recentpos")
            Return setResponse()

        End Function
        ''' <summary>
        ''' Builds summary rows for a comma-separated list of order keys. Example: "12,40" causes
        ''' two inserts into #recentPOKeys, and the select returns order 40 and then order 12. Each
        ''' row carries the order number, total, vendor name, project text and the item of the
        ''' order's lowest detail line.
        ''' </summary>
        Public Function getRecentPOList(ByVal recentPOKeys As String) As DataTable

            Dim POKeys As Array = recentPOKeys.Split(",")

            Dim cmd As String

            ' #recentPOKeys is a session temp table, visible only on the connection that created
            ' it. The connection therefore has to stay open across the CREATE, the INSERTs and the
            ' SELECT. AutoCloseConnection is turned off here and back on after the select.
            d.AutoCloseConnection = False

            cmd = "CREATE TABLE #recentPOKeys (POKey int NULL)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, cmd, True)

            Dim POKey As Int64

            For Each k In POKeys
                ' Each list element gets its own insert. With the default "0", a single row with
                ' key 0 is inserted.
                POKey = u.OverrideBlank(k, 0)
                d.RemoveParameters()
                d.AddParameter("@recentPOKey", POKey)
                cmd = " INSERT #recentPOKeys (POKey) VALUES (@recentPOKey)"
                d.ExecNonQuery(CommandType.Text, cmd, True)
            Next

            cmd = "Select po.PurchaseOrderKey, po.PurchaseOrderNumber, po.PurchaseOrderTotal " + vbCrLf
            cmd += " ,c.CompanyName " + vbCrLf
            ' Each part is wrapped in isnull, so an order with no project gives an empty string.
            ' Example: number "P100" and name "Launch" give "P100 Launch", and a null number gives
            ' just "Launch".
            cmd += " ,isnull(p.ProjectNumber + ' ', '') + isnull(p.ProjectName, '')  as ProjectFullName " + vbCrLf
            cmd += " ,i.ItemName " + vbCrLf
            cmd += " from tPurchaseOrder po (nolock) " + vbCrLf
            cmd += " inner join tCompany c (nolock) on po.VendorKey = c.CompanyKey " + vbCrLf
            cmd += " left outer join tProject p (nolock) on po.ProjectKey = p.ProjectKey " + vbCrLf
            ' The derived table picks the lowest detail key of each order, so each order shows at
            ' most one item name. Because it is a left join, orders without lines still appear
            ' with a null ItemName.
            cmd += " left outer join ( " + vbCrLf
            cmd += "     select pod.PurchaseOrderKey " + vbCrLf
            cmd += "     ,min(pod.PurchaseOrderDetailKey) as PurchaseOrderDetailKey " + vbCrLf
            cmd += "     from tPurchaseOrderDetail pod (nolock)" + vbCrLf
            cmd += "     group by pod.PurchaseOrderKey " + vbCrLf
            cmd += "  ) as detail on detail.PurchaseOrderKey = po.PurchaseOrderKey " + vbCrLf
            cmd += " left outer join tPurchaseOrderDetail pod2 (nolock) on detail.PurchaseOrderDetailKey = pod2.PurchaseOrderDetailKey " + vbCrLf
            cmd += " left outer join tItem i (nolock) on pod2.ItemKey = i.ItemKey " + vbCrLf
            ' The inner join keeps only the requested keys. Keys with no order give no row, and a
            ' key listed twice gives the order twice.
            cmd += " INNER JOIN #recentPOKeys ON po.PurchaseOrderKey = #recentPOKeys.POKey" + vbCrLf
            cmd += " order by po.PurchaseOrderKey desc "

            d.RemoveParameters()
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, cmd)
            d.AutoCloseConnection = True


            Return dt

        End Function
        ''' <summary>
        ''' Closes one line by calling sptPurchaseOrderDetailChangeClose with Closed 1 and returns
        ''' the procedure's VoucherKey output. It then reads the order header's Closed value and the
        ''' line's AmountBilled back so the client sees their state after the change.
        ''' </summary>
        Public Function closeLine(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim podKey As Int64 = u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", podKey)
            d.AddParameter("@Closed", 1)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
            data("VoucherKey") = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)

            d.RemoveParameters()
            ' The key is passed as a string here, while the procedure call above passes it as a
            ' number.
            d.AddParameter("@purchaseOrderDetailKey", podKey.ToString)
            Dim cmd As String = "select po.Closed "
            cmd &= " , po.POKind "
            cmd &= " , po.PurchaseOrderKey "
            cmd &= " , po.PurchaseOrderNumber "
            cmd &= " , pod.LineNumber "
            cmd &= " , pod.AmountBilled "
            cmd &= " from tPurchaseOrder po (nolock) "
            cmd &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            cmd &= " where pod.PurchaseOrderDetailKey = @purchaseOrderDetailKey"
            ' This read follows the change procedure, so the returned Closed and AmountBilled
            ' reflect what the procedure did.
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, cmd)
            Dim closed As Int32
            Dim lineNumber As Int64
            Dim poNumber As String = ""
            Dim poKind As Int32
            Dim amountBilled As Double
            Dim POKey As Int64
            ' If no row is found, the defaults 0 and "" flow into the log message and the
            ' response, and POUpdatedRTN receives 0.
            If d.Populated Then
                closed = u.OverrideNull(dr("Closed"), 0)
                poKind = u.OverrideNull(dr("POKind"), 0)
                lineNumber = u.OverrideNull(dr("LineNumber"), 0)
                POKey = u.OverrideNull(dr("PurchaseOrderKey"), 0)
                poNumber = u.OverrideNull(dr("PurchaseOrderNumber"), "")
                amountBilled = u.OverrideNull(dr("AmountBilled"), 0, 2)
            End If

            f.LogEvent(companyKey, userKey, _
                             getOrderType(poKind), _
                             POKey, _
                             "Line Closed", , _
                             getOrderType(poKind) + " " + poNumber + " line " & lineNumber & " was closed.", _
                             poNumber)

            ' Runs after logging and before the response is filled, using the header key read back
            ' above.
            POUpdatedRTN(POKey)

            data("POClosed") = closed
            data("AmountBilled") = amountBilled

            Return setResponse()

        End Function
        ''' <summary>
        ''' Follows the same sequence as closeLine but passes Closed 0 and logs "Line Reopened". The
        ''' procedure's VoucherKey output is not added to this response.
        ''' </summary>
        Public Function reopenLine(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim podKey As Int64 = u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, podKey)
            d.AddParameter("@Closed", 0)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

            d.RemoveParameters()
            d.AddParameter("@purchaseOrderDetailKey", podKey.ToString)
            Dim cmd As String = "select po.Closed "
            cmd &= " , po.POKind "
            cmd &= " , po.PurchaseOrderKey "
            cmd &= " , po.PurchaseOrderNumber "
            cmd &= " , pod.LineNumber "
            cmd &= " , pod.AmountBilled "
            cmd &= " from tPurchaseOrder po (nolock) "
            cmd &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            cmd &= " where pod.PurchaseOrderDetailKey = @purchaseOrderDetailKey"
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, cmd)
            Dim closed As Int32
            Dim lineNumber As Int64
            Dim poNumber As String = ""
            Dim poKind As Int32
            Dim amountBilled As Double
            Dim POKey As Int64
            If d.Populated Then
                closed = u.OverrideNull(dr("Closed"), 0)
                poKind = u.OverrideNull(dr("POKind"), 0)
                lineNumber = u.OverrideNull(dr("LineNumber"), 0)
                POKey = u.OverrideNull(dr("PurchaseOrderKey"), 0)
                poNumber = u.OverrideNull(dr("PurchaseOrderNumber"), "")
                amountBilled = u.OverrideNull(dr("AmountBilled"), 0, 2)
            End If

            f.LogEvent(companyKey, userKey, _
                             getOrderType(poKind), _
                             POKey, _
                             "Line Reopened", , _
                             getOrderType(poKind) + " " + poNumber + " line " & lineNumber & " was reopened.", _
                             poNumber)

            POUpdatedRTN(POKey)

            data("POClosed") = closed
            data("AmountBilled") = amountBilled
            Return setResponse()

        End Function

        ''' <summary>
        ''' Prebills one line only when Status is 4 and the key is positive. A negative return value
        ''' from sptPurchaseOrderDetailPrebill becomes an error; any other return value is taken as
        ''' the invoice key. On success it reads back the line, invoice line and invoice number,
        ''' logs the event, calls POUpdatedRTN and, if the company preference is set, recalculates
        ''' the invoice taxes. InvoiceKey, InvoiceLineKey, InvoiceNumber and AmountBilled are always
        ''' returned and stay 0 or "" on failure.
        ''' </summary>
        Public Function prebillLine(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim podKey As Int64 = u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0)
            Dim invoiceNumber As String = ""
            Dim poNumber As String = ""
            Dim avalaraEnabled As Int64 = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
            Dim invoiceKey As Int64
            Dim il As Int64
            Dim amountBilled As Double

            If u.OverrideBlank(parms("Status"), 0) = 4 And podKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, podKey)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.ExecNonQuery("sptPurchaseOrderDetailPrebill")

                If d.ReturnValue < 0 Then

                    ' Return codes -1 to -4 and -7 map to the error strings shown. Any other
                    ' negative value gives the generic message with the raw value appended, so -5
                    ' ends in "invoice. -5".
                    Select Case d.ReturnValue
                        Case -1
                            appendError("-331")
                        Case -2
                            appendError("-332")
                        Case -3
                            appendError("-333")
                        Case -4
                            appendError("-334")
                        Case -7
                            appendError("-353")
                        Case Else
                            appendError("The system was not able to create the invoice. " & d.ReturnValue)
                    End Select

                Else

                    invoiceKey = d.ReturnValue

                    d.RemoveParameters()
                    d.AddParameter("@purchaseOrderDetailKey", podKey.ToString)
                    Dim cmd As String = "select po.POKind "
                    cmd &= " , po.PurchaseOrderKey "
                    cmd &= " , po.PurchaseOrderNumber "
                    cmd &= " , pod.LineNumber "
                    cmd &= " , pod.AmountBilled "
                    cmd &= " , pod.InvoiceLineKey "
                    cmd &= " , i.InvoiceNumber "
                    cmd &= " from tPurchaseOrder po (nolock) "
                    cmd &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
                    ' Left joins keep the line in the result even when it has no invoice line, in
                    ' which case InvoiceNumber stays "".
                    cmd &= " left outer join tInvoiceLine il (nolock) on pod.InvoiceLineKey = il.InvoiceLineKey "
                    cmd &= " left outer join tInvoice i (nolock) on il.InvoiceKey = i.InvoiceKey "
                    cmd &= " where pod.PurchaseOrderDetailKey = @purchaseOrderDetailKey"
                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, cmd)
                    Dim lineNumber As Int64
                    Dim poKind As Int32
                    Dim POKey As Int64
                    If d.Populated Then
                        poKind = u.OverrideNull(dr("POKind"), 0)
                        lineNumber = u.OverrideNull(dr("LineNumber"), 0)
                        POKey = u.OverrideNull(dr("PurchaseOrderKey"), 0)
                        poNumber = u.OverrideNull(dr("PurchaseOrderNumber"), "")
                        il = u.OverrideNull(dr("InvoiceLineKey"), 0)
                        invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
                        amountBilled = u.OverrideNull(dr("AmountBilled"), 0, 2)
                    End If

                    f.LogEvent(companyKey, userKey, _
                                     getOrderType(poKind), _
                                     POKey, _
                                     "Prebilled Line", , _
                                     getOrderType(poKind) + " " + poNumber + " line " & lineNumber & " was prebilled", _
                                     poNumber)

                    POUpdatedRTN(POKey)

                    ' The preference read at the top is an Int64 used as a condition, so any
                    ' nonzero value counts as True.
                    If avalaraEnabled Then
                        ' The tax recalculation receives a copy of the incoming request with
                        ' invoiceKey, newTransaction and deleteInvoice added.
                        Dim rr As RemoteObjectRequest = New RemoteObjectRequest(request)
                        Dim ci As WJAPP.Modules.Billing.ClientInvoice = New WJAPP.Modules.Billing.ClientInvoice
                        rr.addParam("invoiceKey", invoiceKey)
                        rr.addParam("newTransaction", True)
                        rr.addParam("deleteInvoice", True)
                        ci.calculateTaxesAvalara(rr)
                    End If
                End If
            Else
                ' Reached when Status is not 4 or the detail key is not positive.
                appendError("Unable to prebill this line")
            End If

            data("InvoiceKey") = invoiceKey
            data("InvoiceLineKey") = il
            data("InvoiceNumber") = invoiceNumber
            data("AmountBilled") = amountBilled
            Return setResponse()

        End Function
        Public Function copyLine(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms("PurchaseOrderDetailKey"))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptPurchaseOrderDetailCopyLine")
            Return setResponse()

        End Function
        ''' <summary>
        ''' Lists the voucher lines tied to one order line, as table linevendorinvoices. Each row
        ''' joins the voucher's invoice number, date and CreditCard value to the line's TotalCost
        ''' and AmountBilled. There is one row per voucher detail, so a voucher with two details for
        ''' the line appears twice.
        ''' </summary>
        Public Function getLineVendorInvoices(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim podKey As Int64 = u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@podKey", podKey)

            Dim cmd As String = "select v.VoucherKey, vd.VoucherDetailKey, v.InvoiceNumber, v.InvoiceDate, vd.TotalCost, vd.AmountBilled " + vbCrLf
            cmd &= ", v.CreditCard " + vbCrLf
            cmd &= " from tVoucherDetail vd (nolock) " + vbCrLf
            cmd &= " inner join tVoucher v (nolock) on vd.VoucherKey = v.VoucherKey " + vbCrLf
            cmd &= " where vd.PurchaseOrderDetailKey = @podKey"

            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, cmd)
            addTable(dt, "linevendorinvoices")
            Return setResponse()

        End Function
        ''' <summary>
        ''' Passes the order key and the CreditCard value from parms, each with a fallback of 0, to
        ''' sptPurchaseOrderGetVoucherList and returns the rows as table ordervendorinvoices.
        ''' </summary>
        Public Function getOrderVendorInvoices(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            d.AddParameter("@CreditCard", SqlDbType.Int, 16, u.OverrideBlank(parms("CreditCard"), 0))
            dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")

            addTable(dt, "ordervendorinvoices")
            Return setResponse()

        End Function

    End Class

End Namespace
