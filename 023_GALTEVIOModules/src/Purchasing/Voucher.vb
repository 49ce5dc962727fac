' Supplies the data behind a voucher entry screen. Each public function takes an ASObject request
' and returns early with response if initRequest fails. It then reads keys from parms, calls
' private helpers that add named result tables through MyBase.addTable, and ends with setResponse.
' Each query block starts with d.RemoveParameters(False) before its own AddParameter calls, so the
' blocks run one after another and never overlap. The member dt is reused: several helpers assign
' it, so a table must be added before the next helper replaces dt. getVendor and
' headerChangeGLCompany return Nothing; callers rely only on the tables they add.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Accounting.Transactions
Imports GALTEVIO.Modules.Accounting
Imports GALTEVIO.Services
Imports System.Data.SqlClient
Imports WJRpt.TransactionReports.Accounting
Imports WJRpt.GeneralReports

Namespace Purchasing
    Partial Public Class Voucher
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region " Class Level Variables  "

        ''' <summary>
        ''' Class-level state; msCurrencyID starts as an empty string, and the other fields start at
        ''' their type defaults.
        ''' </summary>
        Private htProjectKeys As System.Collections.Hashtable
        Private mlVoucherKey As Long
        Private mcVoucherTotal As Double
        Private msCurrencyID As String = ""
#End Region


#Region " getData "
#Region " Public Functions "

        ''' <summary>
        ''' Loads a whole voucher for editing. The header query runs first. Only when it returns
        ''' data are the detail, labor, prepayment, payment, credit card, attachment, tax, credit,
        ''' unpaid labor and open order tables added. With no header row, setResponse is still
        ''' returned but carries none of these tables.
        ''' </summary>
        Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            'initialize request by setting Hashtable data into 
            'variable names corresponding to the keys
            If Not initRequest(request, True, False) Then Return response
            ' These locals are filled from the header row and decide which of the later tables are
            ' loaded and with what filters.
            Dim lVoucherKey As Long
            Dim lVendorKey As Long
            Dim iVoucherType As Integer
            Dim lGLCompanyKey As Long
            Dim cInvoiceTotal As Double
            Dim sCurrencyID As String
            Dim lMediaCompanyKey As Long
            Dim iMediaKind As Integer

            ' A missing or blank VoucherKey becomes 0, so the header query is still run with key 0
            ' rather than failing.
            lVoucherKey = CLng(u.OverrideBlank(parms("VoucherKey"), 0L, ""))

            'get table data 
            '--------------------------------------------------------------
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
            dt = d.ExecuteDataTable("sptVoucherGet")

            If d.Populated Then
                ' Header values are read from the first row only; the same row set is then sent to
                ' the client as "header".
                lVendorKey = CLng(u.OverrideBlank(dt.Rows(0)("VendorKey"), 0L, ""))
                iVoucherType = CInt(u.OverrideBlank(dt.Rows(0)("VoucherType"), 0L, ""))
                lGLCompanyKey = CLng(u.OverrideBlank(dt.Rows(0)("GLCompanyKey"), 0L, ""))
                ' The voucher total is kept only to choose the credit side below; it is not sent
                ' separately.
                cInvoiceTotal = u.OverrideBlank(dt.Rows(0)("VoucherTotal"), 0.0, "", 2)

                sCurrencyID = u.OverrideBlank(dt.Rows(0)("CurrencyID"), "")
                ' CompanyMediaKey and MediaKind decide which open-order query runs at the end of
                ' this function.
                lMediaCompanyKey = CLng(u.OverrideBlank(dt.Rows(0)("CompanyMediaKey"), 0L, ""))
                iMediaKind = CInt(u.OverrideBlank(dt.Rows(0)("MediaKind"), 0L, ""))

                MyBase.addTable(dt, "header", "")

                'get table data
                '---------------------------------------------------------------
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                ' Each following block reuses the header's voucher key; the tables are named so
                ' the client can tell them apart.
                MyBase.addTable(d.ExecuteDataTable("sptVoucherDetailGetList"), "details", "")

                'get table data 
                '--------------------------------------------------------------
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                MyBase.addTable(d.ExecuteDataTable("sptTimeGetVoucherDetail"), "labor", "")

                'get table data
                '--------------------------------------------------------------
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                ' Prepayments here are limited with @Restrict 1 and the header's vendor. The
                ' public getPrepayments uses a different procedure and also filters by GL company
                ' and currency.
                d.AddParameter("@Restrict", 1, 0, 0)
                d.AddParameter("@VendorKey", lVendorKey, 0, 0)

                MyBase.addTable(d.ExecuteDataTable("sptVoucherGetPrePayments"), "prepayments", "")

                'get voucher payments
                '-----------------------------------------------
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                MyBase.addTable(d.ExecuteDataTable("sptVoucherGetPayments"), "payments", "")

                'get voucher credit card splits
                '-----------------------------------------------
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                MyBase.addTable(d.ExecuteDataTable("sptVoucherCCGetList"), "vouchercc", "")

                'get the attachments
                '--------------------------------------------------------------
                If lVoucherKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
                    MyBase.addTable(d.ExecuteDataTable("sptVoucherGetAttachments"), "attachments", "")
                End If

                'get other taxes line info
                MyBase.addTable(getOtherTaxes(lVoucherKey), "taxes", "")

                'get credits, depending if the invoice is negative we need to flip the credits returned
                If cInvoiceTotal >= 0 Then
                    '0 means that you will gett the credit side of both invoices and debit memos
                    MyBase.addTable(getCredits(lVoucherKey, lVendorKey, lGLCompanyKey, 0, 1, String.Empty), "credits", "")
                Else
                    '1 means that you will get credit side of both invoices and debit memos.
                    'we want to flip the person that charges us money and the person that owes some money.
                    MyBase.addTable(getCredits(lVoucherKey, lVendorKey, lGLCompanyKey, 1, 1, String.Empty), "credits", "")
                End If

                'get the improvised payroll stuff if there is a vendor selected and there is no media kind
                '-------------------------------------------------------------
                If lVendorKey > 0 And iMediaKind = 0 Then MyBase.addTable(getUnpaidTimeEntries(lVendorKey, lGLCompanyKey, sCurrencyID), "unpaidLabor", "")

                ' A media kind of 0 takes the ordinary open-order list with an empty PO number.
                ' Any other kind goes to mediaGetOpenOrders with the media company key. Either way
                ' the table is named "openOrders", so the client reads one name for both cases.
                If iMediaKind = 0 Then
                    MyBase.addTable(getOpenOrders(lVendorKey, lGLCompanyKey, sCurrencyID, ""), "openOrders", "")
                Else
                    MyBase.addTable(mediaGetOpenOrders(lVendorKey, lMediaCompanyKey, iMediaKind, lGLCompanyKey, sCurrencyID, ""), "openOrders", "")
                End If
            End If

            Return setResponse()

        End Function

#Region " Get Other Taxes "

        ''' <summary>
        ''' Returns every tax line of the voucher with its detail and sales tax name. The inner
        ''' joins drop tax rows that lack a matching detail or sales tax. The left joins keep lines
        ''' with no purchase order; for those lines PurchaseOrderDetailKey becomes 0 through isnull
        ''' and POKind is null. LineKey repeats VoucherDetailKey under the name the result uses for
        ''' lines.
        ''' </summary>
        Private Function getOtherTaxes(ByVal voucherKey As Long) As DataTable

            Dim sSQL As String

            sSQL = "select  vdt.* "
            sSQL &= ", isnull(vd.PurchaseOrderDetailKey, 0) as PurchaseOrderDetailKey "
            sSQL &= ", vd.SourceDate "
            sSQL &= ", po.POKind "
            sSQL &= " ,vdt.VoucherDetailKey As LineKey "
            sSQL &= " ,st.SalesTaxName "
            sSQL &= " from    tVoucherDetailTax vdt (nolock)"
            sSQL &= " inner join tVoucherDetail vd (nolock) on vdt.VoucherDetailKey = vd.VoucherDetailKey"
            sSQL &= " inner join tSalesTax st (nolock) on vdt.SalesTaxKey = st.SalesTaxKey"
            sSQL &= " left outer join tPurchaseOrderDetail pod (nolock) on vd.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey"
            sSQL &= " left outer join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey"
            ' voucherKey is a Long, so it is appended as plain digits; a key of 42 yields "where
            ' vd.VoucherKey = 42".
            sSQL &= " where vd.VoucherKey = " & voucherKey

            ' No parameters are added because the key is already in the SQL text, but earlier ones
            ' are cleared all the same.
            d.RemoveParameters(False)
            Return d.ExecuteDataTable(CommandType.Text, sSQL)

        End Function

#End Region

#End Region

#End Region

#Region " Unpaid Time Entries  "

        ''' <summary>
        ''' Request entry point for reloading unpaid labor when the vendor, GL company or currency
        ''' changes; missing keys default to 0 and a missing currency to an empty string.
        ''' </summary>
        Public Function getUnpaidTimeEntries(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lVendorKey As Long
            Dim lGLCompanyKey As Long
            Dim sCurrencyID As String

            lVendorKey = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            lGLCompanyKey = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            sCurrencyID = u.OverrideBlank(parms("CurrencyID"), "")

            MyBase.addTable(getUnpaidTimeEntries(lVendorKey, lGLCompanyKey, sCurrencyID), "unpaidLabor", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Shared by getData, getVendor and headerChangeGLCompany; adds the base class's userKey so
        ''' the list depends on the calling user as well as the vendor, GL company and currency.
        ''' </summary>
        Private Function getUnpaidTimeEntries(ByVal vendorKey As Long, ByVal GLCompanyKey As Long, ByVal currencyID As String) As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", vendorKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@CurrencyID", currencyID, 0, 0)
            Return d.ExecuteDataTable("sptTimeGetUnpaid")

        End Function

#End Region


#Region " Order Functions "

#Region " getOrder "

        ''' <summary>
        ''' Looks up a purchase order by key or number, sends it as "po", then loads that order's
        ''' vendor data. The PO's own currency is kept because defaultCurrencyFromVendor stays
        ''' False.
        ''' </summary>
        Public Function getOrder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim lPurchaseOrderKey = CLng(u.OverrideBlank(parms("PurchaseOrderKey"), 0L, ""))
            Dim sPONum = u.OverrideBlank(parms("PurchaseOrderNumber"))


            Dim ds As DataSet
            Dim dr As DataRow
            Dim vendorKey As Long
            Dim glCompanyKey As Long
            Dim currencyID As String = ""
            ' False here means the vendor lookup must not replace the currency read from the
            ' purchase order.
            Dim defaultCurrencyFromVendor = False


            d.RemoveParameters(False)
            ' Both key and number go to the procedure; this function does not pick between them
            ' when both are given.
            d.AddParameter("@PurchaseOrderKey", u.DBValue(lPurchaseOrderKey, 0L), 0, 0)
            d.AddParameter("@PurchaseOrderNumber", sPONum, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Try


                ' Runs sptPurchaseOrderGet as a data set only to add its first table as "po".
                ds = d.ExecuteDataset("sptPurchaseOrderGet")

                If d.Populated Then
                    dt = ds.Tables(0)
                    MyBase.addTable(dt, "po", "")


                    ' Runs the same procedure a second time with the parameters still set from
                    ' above, because nothing clears them in between; this row supplies the vendor,
                    ' GL company and currency.
                    dr = d.ExecuteDataRow("sptPurchaseOrderGet")

                    If d.Populated Then
                        vendorKey = u.OverrideNull(dr("VendorKey"), 0L)
                        glCompanyKey = u.OverrideNull(dr("GLCompanyKey"), 0L)
                        currencyID = u.OverrideNull(dr("CurrencyID"), "")


                        'get the vendor info
                        getVendor(vendorKey, glCompanyKey, currencyID, sPONum, defaultCurrencyFromVendor)

                    End If


                End If
            Catch se As Exception
                ' Any failure in either query or the vendor load is recorded as an error tagged
                ' "row", and the response is still returned below.
                MyBase.appendError(se.Message, "row", "", "")
            End Try

            Return setResponse()
        End Function

#End Region

#Region " getVendor "

        ''' <summary>
        ''' Request entry point for choosing a vendor. It always asks getVendor to take the currency
        ''' from the vendor record, so a currency sent in the request is replaced whenever the
        ''' vendor is found.
        ''' </summary>
        Public Function getVendor(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            'initialize request by setting Hashtable data into 
            'variable names corresponding to the keys
            If Not initRequest(request, True, False) Then Return response

            Dim vendorKey As Long
            Dim glCompanyKey As Long
            Dim purchaseOrderNumber As String
            Dim currencyID As String
            Dim defaultCurrencyFromVendor As Boolean


            vendorKey = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            glCompanyKey = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            purchaseOrderNumber = CStr(u.OverrideBlank(parms("PurchaseOrderNumber"), ""))
            currencyID = CStr(u.OverrideBlank(parms("CurrencyID"), ""))

            defaultCurrencyFromVendor = True

            'get the vendor info
            getVendor(vendorKey, glCompanyKey, currencyID, purchaseOrderNumber, defaultCurrencyFromVendor)

            Return setResponse()
        End Function

        Private Function getVendor(ByVal vendorKey As Long,
                                   ByVal GLCompanyKey As Long,
                                   ByVal currencyID As String,
                                   ByVal purchaseOrderNumber As String,
                                   ByVal defaultCurrencyFromVendor As Boolean) As com.TheSilentGroup.Fluorine.ASObject


            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", vendorKey, 0, 0)
            dt = d.ExecuteDataTable("sptCompanyGet")

            If d.Populated Then

                'do we need to default the currency id based on the vendor chosen
                If defaultCurrencyFromVendor Then

                    ' A vendor with no currency gives an empty string, which then flows into both
                    ' follow-up queries below.
                    currencyID = u.OverrideBlank(dt.Rows(0)("CurrencyID"), "")

                End If

                ' The vendor table must be added here, before getOpenOrders assigns dt and
                ' replaces the row set read above.
                MyBase.addTable(dt, "vendor", "")

                'get the unpaid time entries if a vendor is entered
                '-----------------------------------------------------------------
                MyBase.addTable(getUnpaidTimeEntries(vendorKey, GLCompanyKey, currencyID), "unpaidLabor", "")

                MyBase.addTable(getOpenOrders(vendorKey, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders", "")

            End If

            Return Nothing

        End Function

#End Region

#Region " headerChangeGLCompany "

        ''' <summary>
        ''' Request entry point for a GL company change on the header. It refreshes only the unpaid
        ''' labor and open orders for the new company, without reloading the vendor or changing the
        ''' currency.
        ''' </summary>
        Public Function headerChangeGLCompany(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            'initialize request by setting Hashtable data into 
            'variable names corresponding to the keys
            If Not initRequest(request, True, False) Then Return response

            Dim vendorKey As Long
            Dim glCompanyKey As Long
            Dim currencyID As String
            Dim purchaseOrderNumber As String

            vendorKey = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            glCompanyKey = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            purchaseOrderNumber = CStr(u.OverrideBlank(parms("PurchaseOrderNumber"), ""))
            currencyID = CStr(u.OverrideBlank(parms("CurrencyID"), ""))

            headerChangeGLCompany(vendorKey, glCompanyKey, currencyID, purchaseOrderNumber)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Adds the same two tables that getVendor adds after its lookup. The currency is used
        ''' exactly as given, and the PO number defaults to an empty string.
        ''' </summary>
        Private Function headerChangeGLCompany(ByVal vendorKey As Long, ByVal GLCompanyKey As Long, ByVal currencyID As String, Optional ByVal purchaseOrderNumber As String = "") As com.TheSilentGroup.Fluorine.ASObject

            MyBase.addTable(getUnpaidTimeEntries(vendorKey, GLCompanyKey, currencyID), "unpaidLabor", "")

            MyBase.addTable(getOpenOrders(vendorKey, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders", "")

            Return Nothing

        End Function

#End Region

        Private Function getOpenOrders(ByVal vendorKey As Long, ByVal GLCompanyKey As Long, ByVal currencyID As String, Optional purchaseOrderNumber As String = "") As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", vendorKey, 0, 0)
            d.AddParameter("@PurchaseOrderNumber", u.DBValue(purchaseOrderNumber), 0, 0)
            d.AddParameter("@ProjectNumber", DBNull.Value, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CheckGLCompanyMap", 1, 0, 0)
            d.AddParameter("@CurrencyID", currencyID, 0, 0)
            dt = d.ExecuteDataTable("sptVoucherDetailGetPOList")

            Return dt

        End Function

        ''' <summary>
        ''' Request entry point that sends the open-order list under the name "openOrders". A
        ''' missing PO number or currency becomes an empty string.
        ''' </summary>
        Public Function getOpenOrders(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            Dim GLCompanyKey As Long = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            Dim purchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
            Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

            MyBase.addTable(getOpenOrders(vendorKey, GLCompanyKey, currencyID, purchaseOrderNumber), "openOrders", "")

            Return setResponse()
        End Function
#End Region

#Region " getProject "

        ''' <summary>
        ''' Returns basic project data as "project" for a project key; a missing key becomes 0.
        ''' </summary>
        Public Function getProject(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'initialize request by setting Hashtable data into 
            'variable names corresponding to the keys
            If Not initRequest(request, True, False) Then Return response

            Dim lProjectKey As Long
            lProjectKey = CLng(u.OverrideBlank(parms("ProjectKey"), 0L, ""))

            d.RemoveParameters(False)
            ' Uses the name, SqlDbType, value form of AddParameter, unlike the name, value, 0, 0
            ' form used everywhere else in this class.
            d.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
            dt = d.ExecuteDataTable("sptProjectGetBasic")
            MyBase.addTable(dt, "project", "")

            Return setResponse()

        End Function

#End Region

#Region " Credits/Prepayments "

        ''' <summary>
        ''' Request entry point for credits. Side and AppliedOnly default to 0 when absent, and the
        ''' result is sent under the generic name "table" rather than "credits".
        ''' </summary>
        Public Function getCredits(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            'initialize request by setting Hashtable data into 
            'variable names corresponding to the keys
            If Not initRequest(request, True, False) Then Return response

            Dim lVoucherKey As Long
            Dim lVendorKey As Long
            Dim lGLCompanyKey As Long
            Dim iSide As Integer
            Dim iAppliedOnly As Integer
            Dim sCurrencyID As String

            lVoucherKey = CLng(u.OverrideBlank(parms("VoucherKey"), 0L, ""))
            iSide = CInt(u.OverrideBlank(parms("Side"), 0L, ""))
            lVendorKey = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            lGLCompanyKey = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            iAppliedOnly = CInt(u.OverrideBlank(parms("AppliedOnly"), 0L, ""))
            sCurrencyID = u.OverrideBlank(parms("CurrencyID"), "")

            MyBase.addTable(getCredits(lVoucherKey, lVendorKey, lGLCompanyKey, iSide, iAppliedOnly, sCurrencyID), "table", "")

            Return setResponse()

        End Function


        ''' <summary>
        ''' Shared by getData and the public getCredits. getData always sends appliedOnly 1 and an
        ''' empty currency, and picks side 0 for a total of zero or more and 1 for a negative total;
        ''' a total of -50, for example, gives side 1. The result is also left in the shared dt.
        ''' </summary>
        Private Function getCredits(ByVal voucherKey As Long, ByVal vendorKey As Long, ByVal glCompanyKey As Long, ByVal side As Integer, ByVal appliedOnly As Integer, ByVal currencyID As String) As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", vendorKey, 0, 0)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            d.AddParameter("@Side", side, 0, 0)
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
            d.AddParameter("@AppliedOnly", appliedOnly, 0, 0)
            d.AddParameter("@CurrencyID", currencyID, 0, 0)
            dt = d.ExecuteDataTable("sptVoucherCreditGetList")
            Return dt
        End Function

        ''' <summary>
        ''' Request entry point for prepayments available to a vendor; the result is sent as
        ''' "table".
        ''' </summary>
        Public Function getPrepayments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim voucherKey As Long = CLng(u.OverrideBlank(parms("VoucherKey"), 0L, ""))
            Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey"), 0L, ""))
            Dim glCompanyKey As Long = CLng(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""))
            Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

            ' The private overload takes GL company before vendor, unlike the order these values
            ' are read above, so the arguments are placed to match its signature.
            MyBase.addTable(getPrepayments(voucherKey, glCompanyKey, vendorKey, currencyID), "table", "")

            Return setResponse()
        End Function

        Private Function getPrepayments(ByVal voucherKey As Long, ByVal glCompanyKey As Long, ByVal vendorKey As Long, ByVal currencyID As String) As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
            d.AddParameter("@VendorKey", vendorKey, 0, 0)
            d.AddParameter("@CurrencyID", currencyID, 0, 0)
            dt = d.ExecuteDataTable("sptVoucherGetPrepaymentsForVendor")
            Return dt
        End Function

#End Region

#Region " getAttachments "

        ''' <summary>
        ''' Reloads a voucher's attachments as "table". Unlike getData, there is no check for a
        ''' positive key, so the query also runs for key 0.
        ''' </summary>
        Public Function getAttachments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lVoucherKey As Long
            lVoucherKey = CLng(u.OverrideBlank(parms("VoucherKey"), 0L, ""))

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
            MyBase.addTable(d.ExecuteDataTable("sptVoucherGetAttachments"), "table", "")

            Return setResponse()

        End Function

#End Region

    End Class
End Namespace
