' Serves client requests for insertion order lines: line taxes, custom field sets, vendor details,
' recent order lists, vendor invoices per line, and closing, reopening, prebilling and copying
' lines. Each public request method first calls initRequest and returns the response unchanged if
' it fails, then reads its inputs from parms and runs inline SQL or stored procedures. Results go
' into data, response or named tables before setResponse. The close, reopen and prebill actions
' share one pattern: change the line, read the order and line back with a join, log an event, then
' call POUpdatedRTN with the order key. updateTaxes and getRecentPOList each pair a request entry
' point with an overload that does the work.
Imports System.Data.SqlClient
Imports System.Math

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Tasks.TaskUtils
Imports WJAPP.Modules.Media.MediaUtils
Imports WJAPP.Modules.Billing.BillingUtils

Imports WJAPP.Framework


Namespace WJAPP.Modules.Media
    Partial Public Class InsertionOrder
        Inherits RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation


        Private Function updateTaxes(ByVal line As ASObject, ByVal lineTaxes As Array) As Boolean
            Dim poKey As Long
            Dim podKey As Long
            Dim taxKey As Long
            Dim taxAmount As Double
            Dim tax1Amount As Double
            Dim tax2Amount As Double
            Dim SQL As String = ""
            ' The detail key drives the delete, the per-entry match and the totals update, and the
            ' order key is used only in the totals update.
            podKey = u.OverrideBlank(line.Item("PurchaseOrderDetailKey"), 0, "")
            poKey = u.OverrideBlank(line.Item("PurchaseOrderKey"), 0, "")
            'delete existing taxes
            SQL = "DELETE tPurchaseOrderDetailTax WHERE PurchaseOrderDetailKey = " & podKey
            d.RemoveParameters()
            ' The delete comes before the inserts so that saving the same taxes again does not
            ' duplicate rows. An empty array leaves the line with no tax rows, but the totals
            ' below are still written.
            d.ExecNonQuery(CommandType.Text, SQL)
            For Each tax In lineTaxes
                taxKey = u.OverrideBlank(tax("SalesTaxKey"), 0, "")
                taxAmount = u.OverrideBlank(tax("SalesTaxAmount"), 0.0, "", 2)
                ' This filter lets the client send taxes for several lines in one array while only
                ' this line's entries are stored.
                If podKey = u.OverrideBlank(tax("PurchaseOrderDetailKey"), 0, "") Then
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", podKey)
                    d.AddParameter("@SalesTaxKey", taxKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, taxAmount)
                    d.ExecNonQuery("sptPurchaseOrderDetailTaxInsert")
                End If
            Next
            ' The totals come from the line as the client sent it. They are not summed from the
            ' entries inserted above, so the two can differ if the client's figures disagree.
            taxAmount = u.OverrideBlank(line.Item("SalesTaxAmount"), 0.0, "", 2)
            tax1Amount = u.OverrideBlank(line.Item("SalesTax1Amount"), 0.0, "", 2)
            tax2Amount = u.OverrideBlank(line.Item("SalesTax2Amount"), 0.0, "", 2)
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", podKey)
            d.AddParameter("@PurchaseOrderKey", poKey)
            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, taxAmount)
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, tax1Amount)
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, tax2Amount)
            d.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")


        End Function

        ''' <summary>
        ''' updateTaxes
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function updateTaxes(ByVal request As ASObject) As ASObject
            ' If initRequest fails, no tax rows are touched.
            If Not MyBase.initRequest(request) Then Return response
            Dim line As ASObject
            Dim lineTaxes As Array
            line = parms("dataItem")
            lineTaxes = parms("lineTaxes")
            ' The private overload's Boolean result is not used, so the response returned carries
            ' no tax-specific outcome.
            updateTaxes(line, lineTaxes)
            Return Me.response

        End Function

        ''' <summary>
        ''' getOtherTaxes
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function getOtherTaxes(ByVal request As ASObject) As ASObject
            Dim poKey As Long
            Dim podKey As Long

            If Not MyBase.initRequest(request) Then Return response

            Dim dataItem As ASObject
            dataItem = parms("dataItem")

            podKey = u.OverrideBlank(dataItem.Item("PurchaseOrderDetailKey"), 0, "")
            poKey = u.OverrideBlank(dataItem.Item("PurchaseOrderKey"), 0, "")

            ' Access is checked on the order key before any tax data is read.
            If Not MyBase.checkAccess("tPurchaseOrder", poKey) Then
                Return setResponseAccessDenied()
            End If

            Dim SQL As String = ""
            ' Lists the company's active taxes that have no AvalaraRegionKey, excluding the
            ' order's two header taxes and any tax already on this line, so the client is offered
            ' only taxes that can still be added. The isnull(...,0) in each subquery matters: one
            ' NULL in a NOT IN list makes SQL return no rows at all, so an order without a second
            ' tax would otherwise hide every tax.
            SQL = "select * from tSalesTax (nolock) where CompanyKey = " & companyKey & " and Active = 1 and AvalaraRegionKey IS NULL " & vbCrLf
            SQL = SQL & "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = " & poKey & " )" & vbCrLf
            SQL = SQL & "and SalesTaxKey not in (select isnull(SalesTax2Key,0) from tPurchaseOrder (nolock) where PurchaseOrderKey = " & poKey & " )" & vbCrLf
            SQL = SQL & "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tPurchaseOrderDetailTax (nolock) where PurchaseOrderDetailKey = " & podKey & " )" & vbCrLf
            SQL = SQL & "order by SalesTaxName "

            ' The client receives the result as the table "newlinetaxes".
            MyBase.addTable(d.ExecuteDataTable(CommandType.Text, SQL), "newlinetaxes")

            Return Me.response
        End Function

        ''' <summary>
        ''' getPOTypeCF
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function getPOTypeCF(ByVal request As ASObject) As ASObject

            Dim POTypeKey As Long, HeaderFieldSetKey As Long, DetailFieldSetKey As Long

            If Not MyBase.initRequest(request) Then Return response

            ' When the type key is 0 or less, the type lookup is skipped. Both field set keys then
            ' stay 0 and the detail name stays empty, yet the custom field loads below still run
            ' with those zeros.
            POTypeKey = u.OverrideBlank(parms("purchaseOrderTypeKey"), 0, "")
            Dim DetailFieldSetName As String = ""

            If POTypeKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderTypeKey", POTypeKey)
                Dim row As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                If d.Populated Then
                    HeaderFieldSetKey = u.OverrideNull(row("HeaderFieldSetKey"), 0)
                    DetailFieldSetKey = u.OverrideNull(row("DetailFieldSetKey"), 0)
                    DetailFieldSetName = u.OverrideNull(row("DetailFieldSetName"), "")
                End If
            End If


            Dim cfm As New GALTEVIO.Framework.CFManager
            ' Header and detail custom fields are both loaded with True as the third argument.
            ' That is the same flag getLineTypeCF passes only when requiredOnly is 1.
            data("CF") = cfm.loadCF(HeaderFieldSetKey, 0, True, userKey)
            data("CF_Detail") = cfm.loadCF(DetailFieldSetKey, 0, True, userKey)
            ' The keys and detail name are returned alongside the loaded fields, so the client can
            ' use them later without asking for the order type again.
            data("HeaderFieldSetKey") = HeaderFieldSetKey
            data("DetailFieldSetKey") = DetailFieldSetKey
            data("DetailFieldSetName") = DetailFieldSetName
            Return setResponse()

        End Function

        ''' <summary>
        ''' getLineTypeCF
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function getLineTypeCF(ByVal request As ASObject) As ASObject
            Dim fieldSetKey As Long, requiredOnly As Long


            If Not MyBase.initRequest(request) Then Return response

            fieldSetKey = u.OverrideBlank(parms("fieldsetKey"), 0, "")
            requiredOnly = u.OverrideBlank(parms("requiredOnly"), 0, "")

            Dim cfm As New GALTEVIO.Framework.CFManager

            ' Only the value 1 selects True. A 0, any other number or a missing value falls to the
            ' False branch.
            If requiredOnly = 1 Then
                data("CF") = cfm.loadCF(fieldSetKey, 0, True, userKey)
            Else
                data("CF") = cfm.loadCF(fieldSetKey, 0, False, userKey)
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' getVendor
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function getVendor(ByVal request As ASObject) As ASObject
            Dim vendorKey As Long

            If Not MyBase.initRequest(request) Then Return response

            vendorKey = u.OverrideBlank(parms("VendorKey"), 0, "")

            ' Access is checked against tCompany with the vendor key before the company row is
            ' read.
            If Not MyBase.checkAccess("tCompany", vendorKey) Then
                Return setResponseAccessDenied()
            End If

            Dim companyRow As DataRow = f.GetCompanyRow(vendorKey)
            ' The row is placed directly on the response rather than inside data, so the client
            ' reads it as response.companyRow.
            response("companyRow") = companyRow
            Return setResponse()

        End Function

        ''' <summary>
        ''' getVendorDetails
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function getVendorDetails(ByVal request As ASObject) As ASObject
            Dim vendorKey As Long
            Dim vendorID As String

            If Not MyBase.initRequest(request) Then Return response

            vendorKey = u.OverrideBlank(parms("vendorKey"), 0, "")

            ' The access check uses whatever key was sent, before any lookup by vendor ID. When
            ' only an ID is supplied, the key checked here is 0.
            If Not MyBase.checkAccess("tCompany", vendorKey) Then
                Return setResponseAccessDenied()
            End If

            vendorID = u.OverrideBlank(parms("vendorID"))

            Dim billingContactsResponse As ASObject = Nothing

            ' An error is raised only when both inputs are absent. A non-zero key is used as
            ' given, and any ID is ignored.
            If (vendorKey = 0) And (vendorID.Length = 0) Then
                Me.appendError("A vendor id is required")
            Else

                ' A missing key is resolved from the ID through ValidVendor. A result of 0 is
                ' reported as an invalid vendor ID.
                If vendorKey = 0 Then vendorKey = f.ValidVendor(companyKey, vendorID)
                If vendorKey = 0 Then
                    Me.appendError("The vendor id is not valid")
                Else
                    ' Builds a second request with the same company and user that asks the contact
                    ' lookup for billing contacts, restricted to this vendor through the
                    ' restictCompanyKey parameter. Its table is copied into the response further
                    ' down.
                    Dim request2 As New RemoteObjectRequest(companyKey, userKey)
                    Dim lookup As New GALTEVIO.Framework.CommonFunctions.Lookup
                    request2.addParam("searchMode", "billingContacts")
                    request2.addParam("restictCompanyKey", vendorKey)
                    billingContactsResponse = lookup.contact(request2)
                End If

            End If

            ' The company row, contacts and addresses are added only when no error was appended
            ' above, so a failed lookup returns the errors alone.
            If Not MyBase.errorsExist Then
                Dim companyRow As DataRow = f.GetCompanyRow(vendorKey)
                response("companyRow") = companyRow

                If billingContactsResponse IsNot Nothing Then
                    ' The contact lookup's data.table becomes data.vendorContacts in this
                    ' response.
                    response("data")("vendorContacts") = billingContactsResponse("data")("table")
                End If

                ' Active addresses are requested with the vendor as CompanyKey and no entity or
                ' address filter, then returned as "vendorAddresses".
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", vendorKey)
                d.AddParameter("@Entity", DBNull.Value)
                d.AddParameter("@EntityKey", DBNull.Value)
                d.AddParameter("@Active", 1)
                d.AddParameter("@AddressKey", DBNull.Value)

                MyBase.addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")

            End If


            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns a list of POs
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>PO List</returns>
        Public Function getRecentPOList(ByVal request As ASObject) As ASObject
            Dim recentPOKeys As String

            If Not MyBase.initRequest(request) Then Return response

            ' The key text is a comma-separated list of order keys, which the string overload
            ' filters before building its query.
            recentPOKeys = u.OverrideBlank(parms.Item("recentPOKeys"), "0")

            ' dt is a class-level field that this method, the overload and getLineVendorInvoices
            ' all assign, so its value after any call is the latest query's result.
            dt = getRecentPOList(recentPOKeys)
            MyBase.addTable(dt, "recentpos")
            Return setResponse()
        End Function


        ''' <summary>
        ''' Each comma-separated piece is trimmed and kept only if it parses as a Long, then written
        ''' back from the parsed number. The IN list therefore holds only numbers: for example, "
        ''' 12, abc,7 " becomes "12,7". Nothing or Nothing-like input is treated as an empty string.
        ''' </summary>
        Public Function getRecentPOList(ByVal recentPOKeys As String) As DataTable

            Dim keyList As New List(Of String)
            For Each keyText As String In If(recentPOKeys, "").Split(","c)
                Dim keyValue As Long
                If Long.TryParse(keyText.Trim(), keyValue) Then keyList.Add(keyValue.ToString())
            Next
            ' If no piece parses, "0" keeps the IN list syntactically valid instead of producing
            ' "in ()".
            If keyList.Count = 0 Then keyList.Add("0")

            Dim SQL As String
            SQL = "select po.PurchaseOrderKey, po.PurchaseOrderNumber, po.PurchaseOrderTotal " & vbCrLf
            SQL += " ,c.CompanyName " & vbCrLf
            ' In SQL Server, adding a NULL ProjectNumber to ' ' gives NULL, so isnull turns it
            ' into ''. For example, number "P1" with name "Spring" gives "P1 Spring", and a NULL
            ' number with name "Spring" gives "Spring".
            SQL += " ,isnull(p.ProjectNumber + ' ', '') + isnull(p.ProjectName, '')  as ProjectFullName " & vbCrLf
            SQL += " ,i.ItemName " & vbCrLf
            SQL += " from tPurchaseOrder po (nolock) " & vbCrLf
            ' An inner join, so an order whose VendorKey matches no company is left out of the
            ' list.
            SQL += " inner join tCompany c (nolock) on po.VendorKey = c.CompanyKey " & vbCrLf
            SQL += " left outer join tProject p (nolock) on po.ProjectKey = p.ProjectKey " & vbCrLf
            ' The derived table picks each order's lowest detail key. Every order therefore yields
            ' one row, showing the item of its first line. Orders with no lines still appear
            ' through the left joins, with a NULL ItemName.
            SQL += " left outer join ( " & vbCrLf
            SQL += "     select pod.PurchaseOrderKey " & vbCrLf
            SQL += "     ,min(pod.PurchaseOrderDetailKey) as PurchaseOrderDetailKey " & vbCrLf
            SQL += "     from tPurchaseOrderDetail pod (nolock)" & vbCrLf
            SQL += "     group by pod.PurchaseOrderKey " & vbCrLf
            SQL += "  ) as detail on detail.PurchaseOrderKey = po.PurchaseOrderKey " & vbCrLf
            SQL += " left outer join tPurchaseOrderDetail pod2 (nolock) on detail.PurchaseOrderDetailKey = pod2.PurchaseOrderDetailKey " & vbCrLf
            SQL += " left outer join tItem i (nolock) on pod2.ItemKey = i.ItemKey " & vbCrLf
            SQL += " where po.PurchaseOrderKey in (" & String.Join(",", keyList) & ") " & vbCrLf
            ' The highest key, normally the most recently created order, comes first.
            SQL += " order by po.PurchaseOrderKey desc "

            d.RemoveParameters()
            dt = d.ExecuteDataTable(CommandType.Text, SQL)
            Return dt

        End Function

        ''' <summary>
        ''' closeLine
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function closeLine(ByVal request As ASObject) As ASObject

            If Not MyBase.initRequest(request) Then Return response

            d.RemoveParameters()
            ' The same stored procedure serves both close and reopen, and the @Closed value
            ' selects the direction.
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, ""))
            d.AddParameter("@Closed", 1) 'close
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            ' The procedure can hand back a voucher key, which is returned to the client as
            ' data.VoucherKey.
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

            data("VoucherKey") = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)


            ' The order and line are read back after the change, so Closed reflects the order's
            ' state once the procedure has run. That value is sent to the client as POClosed.
            d.RemoveParameters()
            Dim SQL As String
            SQL = "select po.Closed "
            SQL += " , po.POKind "
            SQL += " , po.PurchaseOrderKey "
            SQL += " , po.PurchaseOrderNumber "
            SQL += " , pod.LineNumber "
            SQL += " , pod.AmountBilled "
            SQL += " from tPurchaseOrder po (nolock) "
            SQL += " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            SQL += " where pod.PurchaseOrderDetailKey = " & u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")


            Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, SQL)

            Dim killOrder As Integer
            Dim LineNumber As Long
            Dim PurchaseOrderKey As Long
            Dim PurchaseOrderNumber As String = ""
            Dim AmountBilled As Double

            ' If no row comes back, the key, number and amount keep their defaults of 0 and "".
            ' The log entry and POUpdatedRTN below still run, with order key 0.
            If d.Populated Then
                killOrder = u.OverrideNull(row("Closed"), 0)
                LineNumber = u.OverrideNull(row("LineNumber"), 0)
                PurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
                PurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
                AmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
            End If

            ' Records the close against the order, naming the order number and line number in the
            ' message.
            f.LogEvent(companyKey, userKey, "Insertion Order", PurchaseOrderKey, "Line Closed", 0, "Insertion Order " & PurchaseOrderNumber & " line " & LineNumber & " was closed.", PurchaseOrderNumber)

            POUpdatedRTN(PurchaseOrderKey)

            data("POClosed") = killOrder
            data("AmountBilled") = AmountBilled
            ' The detail key is echoed back so the client can match this response to the line it
            ' acted on.
            data("PurchaseOrderDetailKey") = u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")
            Return setResponse()

        End Function


        ''' <summary>
        ''' reopenLine
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function reopenLine(ByVal request As ASObject) As ASObject


            If Not MyBase.initRequest(request) Then Return response

            ' Calls the same procedure as closeLine, with @Closed set to 0.
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, ""))
            d.AddParameter("@Closed", 0) 'reopen
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

            d.RemoveParameters()

            Dim SQL As String
            SQL = "select po.Closed "
            SQL += " , po.POKind "
            SQL += " , po.PurchaseOrderKey "
            SQL += " , po.PurchaseOrderNumber "
            SQL += " , pod.LineNumber "
            SQL += " , pod.AmountBilled "
            SQL += " from tPurchaseOrder po (nolock) "
            SQL += " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            SQL += " where pod.PurchaseOrderDetailKey = " & u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")

            ' The order is read back after the reopen, so POClosed reports the order's Closed flag
            ' as it stands now.
            Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, SQL)

            Dim killOrder As Integer
            Dim POKind As Integer
            Dim LineNumber As Long
            Dim PurchaseOrderKey As Long
            Dim PurchaseOrderNumber As String = ""
            Dim AmountBilled As Double

            ' With no matching row, the log and update below run with order key 0 and an empty
            ' order number.
            If d.Populated Then
                killOrder = u.OverrideNull(row("Closed"), 0)
                POKind = u.OverrideNull(row("POKind"), 0)
                LineNumber = u.OverrideNull(row("LineNumber"), 0)
                PurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
                PurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
                AmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
            End If

            ' Recorded as "Line Reopened", mirroring the event closeLine writes.
            f.LogEvent(companyKey, userKey, "Insertion Order", PurchaseOrderKey, "Line Reopened", 0, "Insertion Order " & PurchaseOrderNumber & " line " & LineNumber & " was reopened.", PurchaseOrderNumber)

            POUpdatedRTN(PurchaseOrderKey)

            data("POClosed") = killOrder
            data("AmountBilled") = AmountBilled
            data("PurchaseOrderDetailKey") = u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")
            Return setResponse()

        End Function

        ' The order line status that lets a line be prebilled (4, approved, as BroadcastOrder's prebill checks).
        Private Enum PurchaseOrderDetailStatus
            OKToInvoice = 4
        End Enum

        ''' <summary>
        ''' prebillLine
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function prebillLine(ByVal request As ASObject) As ASObject

            Dim InvoiceKey As Long
            Dim InvoiceLineKey As Long
            Dim LineNumber As Long
            Dim PurchaseOrderKey As Long
            Dim InvoiceNumber As String = ""
            Dim PurchaseOrderNumber As String = ""
            Dim AmountBilled As Double

            If Not MyBase.initRequest(request) Then Return response

            ' The preference is read as a number, and any non-zero value later switches on the
            ' Avalara tax step.
            Dim vtxAvalara As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

            ' Prebilling needs three things: the billingeditinvoice right, a Status of
            ' OKToInvoice, and a positive detail key. Because VB's And does not short-circuit,
            ' hasRight is called even when the other two conditions fail. Any failure gives the
            ' single "Unable to prebill this line" error.
            If MyBase.hasRight("billingeditinvoice", True) And u.OverrideBlank(parms.Item("Status"), 0, "") = PurchaseOrderDetailStatus.OKToInvoice And u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "") > 0 Then

                d.RemoveParameters()
                ' The raw parms value is passed here, while the check above and the read-back
                ' below use the OverrideBlank result.
                d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms.Item("PurchaseOrderDetailKey"))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.ExecNonQuery("sptPurchaseOrderDetailPrebill")

                ' Negative return values are failures. Codes -1 to -4 and -7 map to fixed message
                ' codes, and any other negative value is reported with its number in the text.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            Me.appendError("-331")
                        Case -2
                            Me.appendError("-332")
                        Case -3
                            Me.appendError("-333")
                        Case -4
                            Me.appendError("-334")
                        Case -7
                            Me.appendError("-353")
                        Case Else
                            Me.appendError("The system was not able to create the invoice. " & d.ReturnValue)
                    End Select
                Else
                    ' A non-negative return value is taken as the key of the invoice the prebill
                    ' produced.
                    InvoiceKey = d.ReturnValue

                    d.RemoveParameters()
                    Dim SQL As String
                    SQL = "select po.POKind "
                    SQL += " , po.PurchaseOrderKey "
                    SQL += " , po.PurchaseOrderNumber "
                    SQL += " , pod.LineNumber "
                    SQL += " , pod.AmountBilled "
                    SQL += " , pod.InvoiceLineKey "
                    SQL += " , i.InvoiceNumber "
                    SQL += " from tPurchaseOrder po (nolock) "
                    SQL += " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
                    ' Left joins, so the line is still returned with an empty InvoiceNumber if it
                    ' has no invoice line link.
                    SQL += " left outer join tInvoiceLine il (nolock) on pod.InvoiceLineKey = il.InvoiceLineKey "
                    SQL += " left outer join tInvoice i (nolock) on il.InvoiceKey = i.InvoiceKey "
                    SQL += " where pod.PurchaseOrderDetailKey = " & u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")

                    Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, SQL)

                    Dim POKind As Integer

                    If d.Populated Then
                        POKind = u.OverrideNull(row("POKind"), 0)
                        LineNumber = u.OverrideNull(row("LineNumber"), 0)
                        PurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
                        InvoiceLineKey = u.OverrideNull(row("InvoiceLineKey"), 0)
                        PurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
                        InvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
                        AmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
                    End If

                    f.LogEvent(companyKey, userKey, "Insertion Order", PurchaseOrderKey, "Prebilled Line", 0, "Insertion Order " & PurchaseOrderNumber & " line " & LineNumber & " was prebilled", PurchaseOrderNumber)

                    POUpdatedRTN(PurchaseOrderKey)

                    ' The Long preference is used as a condition, so 0 skips this step and any
                    ' other value runs it.
                    If vtxAvalara Then
                        ' The new request is built from the original request. It asks
                        ' ClientInvoice to calculate Avalara taxes for the new invoice with a new
                        ' transaction and deleteInvoice set. Its result is not merged into this
                        ' response.
                        Dim request2 As New RemoteObjectRequest(request), ci As New WJAPP.Modules.Billing.ClientInvoice

                        request2.addParam("invoiceKey", InvoiceKey)
                        request2.addParam("newTransaction", True)
                        request2.addParam("deleteInvoice", True)

                        ci.calculateTaxesAvalara(request2)
                    End If



                End If
            Else
                Me.appendError("Unable to prebill this line")
            End If
            ' These fields are filled on every path. After an access failure or a procedure error,
            ' the client gets 0 or "" for the invoice fields.
            data("InvoiceKey") = InvoiceKey
            data("InvoiceLineKey") = InvoiceLineKey
            data("InvoiceNumber") = InvoiceNumber
            data("AmountBilled") = AmountBilled
            data("PurchaseOrderDetailKey") = u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")
            Return setResponse()

        End Function

        ''' <summary>
        ''' Clones the line
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        Public Function copyLine(ByVal request As ASObject) As ASObject


            If Not MyBase.initRequest(request) Then Return response

            Dim newPurchaseOrderDetailKey As Long = 0
            d.RemoveParameters()
            ' The copy procedure reports the new detail key through the identity output parameter.
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms.Item("PurchaseOrderDetailKey"))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptPurchaseOrderDetailCopyLine")
            newPurchaseOrderDetailKey = d.GetIdentity("@oIdentity")


            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", newPurchaseOrderDetailKey)
            ' The new line is read in full so the client receives it ready to display.
            Dim orderRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")
            Dim cfm As New GALTEVIO.Framework.CFManager

            Dim lineItem As New ASObject

            lineItem = u.getASObjectFromDataRow(orderRow, False)

            ' Custom fields are loaded by the copied line's CustomFieldKey with field set key 0
            ' and False. A line with no CustomFieldKey passes 0.
            lineItem("CF") = cfm.loadCF(0, u.OverrideNull(lineItem.Item("CustomFieldKey"), 0), False, userKey)

            data("purchaseDetail") = lineItem

            Return setResponse()

        End Function


        ''' <summary>
        ''' getLineVendorInvoices
        ''' </summary>
        ''' <param name="request">Standard request object</param>
        ''' <returns>Standard response object</returns>
        public Function getLineVendorInvoices(ByVal request As ASObject) As ASObject

            Dim SQL As String
            Dim podKey As Long

            If not initRequest(request) Then Return response

            podKey = u.OverrideBlank(parms.Item("PurchaseOrderDetailKey"), 0, "")

            ' Gets one row per voucher detail that references this line, with the owning voucher's
            ' invoice number, date and credit card flag. A voucher with two details on the line
            ' appears twice.
            SQL = "select v.VoucherKey, vd.VoucherDetailKey, v.InvoiceNumber, v.InvoiceDate, vd.TotalCost, vd.AmountBilled " & vbCrLf
            SQL += ", v.CreditCard " & vbCrLf
            SQL += " from tVoucherDetail vd (nolock) " & vbCrLf
            SQL += " inner join tVoucher v (nolock) on vd.VoucherKey = v.VoucherKey " & vbCrLf
            SQL += " where vd.PurchaseOrderDetailKey = " & podKey
            d.RemoveParameters()
            dt = d.ExecuteDataTable(CommandType.Text, SQL)

            ' The client receives the rows as the table "linevendorinvoices".
            MyBase.addTable(dt, "linevendorinvoices")
            Return setResponse()

        End Function


    End Class
End Namespace
