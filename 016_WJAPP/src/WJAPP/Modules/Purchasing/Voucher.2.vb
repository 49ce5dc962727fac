' Serves read requests for a single purchasing voucher and its related records to a client that
' exchanges ASObject request and response objects. Each public entry point follows the same
' pattern: initRequest, an access check on the tVoucher record against the edit or view right,
' filling the shared data object from stored procedures, then setResponse. getData is the full
' screen load, covering setup, header, lines, labor, payments, attachments, taxes, counts, lookup
' lists and the applied-amount summary. The smaller entry points reload one part each and reuse
' the same private helpers. Those helpers share one db parameter list, so every query clears it
' with RemoveParameters before adding its own parameters.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework

Namespace WJAPP.Modules.Purchasing

Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation


#Region "Getters"

#Region "Details Data"


#End Region

#Region "Header"
    ''' <summary>
    ''' Builds the whole voucher edit payload. If initRequest fails, its prepared response is
    ''' returned unchanged. If the access check fails, access denied is returned before any voucher
    ''' data is read.
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If

        ' These comma-separated right and setting names are used only by packageSetup below, so
        ' they matter only on a first load.
        Dim rights As String = "purch_editvoucher,adminUserSettings,accteditanytime,gl_currencyrates,gl_postvoucher,gl_unpost,adminsetup_GLSettings,menu_todayAccounting,purch_viewvoucher"
        rights &= ",useActivities"
        Dim settings As String = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLAccounts,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment"
        settings &= ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment"
        settings &= ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName"
        settings &= ",DefaultExpenseAccountNumber,DefaultExpenseAccountName,DefaultExpenseAccountKey"
        settings &= ",DefaultAPAccountNumber,DefaultAPAccountName,DefaultAPAccountKey"
        settings &= ",DefaultClassKey,DefaultClassID,DefaultClassName"
        settings &= ",Customizations,FirstMonth"
        settings &= ",APInvoiceToPostingDate"
        settings &= ",UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments,HideExpenseReportItems"

        Dim voucherHeader As ASObject
        ' With Import=1 the method takes a short path: it returns only the header plus the raw
        ' detail rows nested under data("voucher")("details"). Setup, custom fields, lists,
        ' summary and history logging are all skipped.
        If OverrideBlank(parms("Import"), 0) = 1 Then
            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            voucherHeader = db.ExecuteASObject("sptVoucherGet")
            data("voucher") = voucherHeader
            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            Dim lines As ArrayList = db.ExecuteArrayList("sptVoucherDetailGetList")
            data("voucher")("details") = lines.ToArray()
            Return setResponse()
        End If


        ' Package setup is done only while the request's loaded flag is unset, so a client that
        ' already holds the rights and settings avoids reloading them.
        If Not loaded("loaded") Then
            packageSetup(data, "", rights, settings, "voucherEdit")
        End If

        ' WebDAV is initialised either when the client asks for it with loadWebDav=1 or on a first
        ' load.
        If OverrideBlank(parms("loadWebDav"), 0) = 1 Or Not loaded("loaded") Then
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        db.RemoveParameters()
        db.AddParameter("@VoucherKey", voucherKey)
        voucherHeader = db.ExecuteASObject("sptVoucherGet")

        Dim vendorKey As Long
        ' Everything below depends on sptVoucherGet having returned a row. A key with no header
        ' row falls to the Else branch and is answered as access denied, even though checkAccess
        ' passed.
        If db.Populated Then
            vendorKey = OverrideBlank(voucherHeader("VendorKey"), 0)
            Dim GLCompanyKey As Long = OverrideBlank(voucherHeader("GLCompanyKey"), 0)
            Dim voucherTotal As Double = OverrideBlank(voucherHeader("VoucherTotal"), 0, , 2)
            Dim currencyID As String = OverrideBlank(voucherHeader("CurrencyID"), "")
            Dim mediaKey As Long = OverrideBlank(voucherHeader("CompanyMediaKey"), 0)
            Dim mediaKind As Int32 = OverrideBlank(voucherHeader("MediaKind"), 0)
            data("voucher") = voucherHeader

            Dim cfm As New CFManager()
            ' The voucher's own CustomFieldKey takes precedence and loads its stored values. Only
            ' when that key is absent and the voucher has a purchase order type is the type's
            ' HeaderFieldsetKey loaded instead, with no custom field key.
            If OverrideNull(data("voucher")("CustomFieldKey"), 0) > 0 Then
                data("voucher")("CF") = cfm.loadCF(0, CType(data("voucher")("CustomFieldKey"), Long), , userKey)
            ElseIf OverrideNull(voucherHeader("PurchaseOrderTypeKey"), 0) > 0 Then
                db.RemoveParameters()
                db.AddParameter("@PurchaseOrderTypeKey", OverrideNull(voucherHeader("PurchaseOrderTypeKey"), 0))
                Dim row As DataRow = db.ExecuteDataRow("sptPurchaseOrderTypeGet")
                data("voucher")("CF") = cfm.loadCF(OverrideNull(row("HeaderFieldsetKey"), 0), 0, , userKey)
            End If

            'line data
            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            Dim dt As DataTable = db.ExecuteDataTable("sptVoucherDetailGetList")
            Dim results As New ArrayList
            ' Each detail row is converted to an ASObject so that a CF member can be attached.
            ' Only rows with a positive CustomFieldKey get one.
            For Each row As DataRow In dt.Rows
                Dim fs As New ASObject()
                fs = getASObjectFromDataRow(row)

                If OverrideNull(row("CustomFieldKey"), 0) > 0 Then
                    fs("CF") = cfm.loadCF(0, OverrideNull(row("CustomFieldKey"), 0), , userKey)
                End If

                results.Add(fs)
            Next

            data("lines") = results.ToArray()

            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            addTable(db.ExecuteDataTable("sptTimeGetVoucherDetail"), "labor")

            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            addTable(db.ExecuteDataTable("sptVoucherGetPayments"), "payments")

            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            addTable(db.ExecuteDataTable("sptVoucherCCGetList"), "vouchercc")

            ' Attachments are queried only for a positive key. With a key of 0 the response
            ' carries no attachments table.
            If voucherKey > 0 Then

                db.RemoveParameters()
                db.AddParameter("@VoucherKey", voucherKey)
                addTable(db.ExecuteDataTable("sptVoucherGetAttachments"), "attachments")
            End If


            ' Taxes come from the inline query in getOtherTaxes, and open counts are added under
            ' data("counts").
            addTable(getOtherTaxes(voucherKey), "taxes")
            getOpenCounts(voucherKey, userKey)
        Else
            Return setResponseAccessDenied()
        End If

        ' parms("lists") holds list names separated by "|". For example "a|b" runs spInitLoad
        ' twice, each call with its own CheckTime_a or CheckTime_b value. A list is added only
        ' when its query returned rows. tCurrencyCompany is converted into a
        ' Description/CurrencyID lookup list, while the others are added as raw tables.
        data.Add("lists", New ASObject)
        If parms("lists") IsNot Nothing Then
            Dim lists As String() = parms("lists").ToString.Split("|")
            For i As Integer = 0 To lists.Length - 1
                Dim listString As String = lists(i)
                db.RemoveParameters()
                db.AddParameter("@List", listString)
                db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & lists(i)))))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("spInitLoad")
                If db.Populated Then
                    If lists(i) = "tCurrencyCompany" Then
                        data("lists").Add(lists(i), LookupUtils.packageLookupList(dt, "Description", "CurrencyID", , , , , , , "All", , , , , "Is Blank"))
                    Else
                        data("lists").Add(lists(i), dt)
                    End If
                End If

            Next
        End If

        ' Users who hold the purch_approvevoucher right become the approver lookup, keeping the
        ' UserKey, UserName, Active and CompanyKey columns.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@RightID", "purch_approvevoucher")
        Dim appList As DataTable = db.ExecuteDataTable("sptUserGetListByRightID")
        Dim aroArray As Array = LookupUtils.packageLookupList(appList, "UserName", "UserKey", , "UserKey|UserName|Active|CompanyKey", , , , , "All", , , , , "Is Blank")

        data("approvers") = aroArray
        ' vendorKey was set from the header above. This line is reached only when a header row
        ' existed, because otherwise the method has already returned.
        data.Add("addressList", getAddressList(vendorKey))
        ' Reads VoucherKey from parms again and fills the summary through the loadBottomSummary
        ' overload that takes a key.
        data.Add("summary", loadBottomSummary(OverrideBlank(parms("VoucherKey"), 0)))

        ' GL company access rows are fetched for the four entity types company, office, item and
        ' GL account in a single call.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Entity1", "tCompany")
        db.AddParameter("@Entity2", "tOffice")
        db.AddParameter("@Entity3", "tItem")
        db.AddParameter("@Entity4", "tGLAccount")
        addTable(db.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Active", 1)
        addTable(db.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes")

        ' Active custom field sets owned by the company and associated with PO_Detail become
        ' poDetailTypes.
        db.RemoveParameters()
        db.AddParameter("@OwnerEntityKey", companyKey)
        db.AddParameter("@AssociatedEntity", "PO_Detail")
        db.AddParameter("@Active", 1)
        addTable(db.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes")


        ' App history is logged only when a header object exists. The description falls back to
        ' "Vendor Invoice" when InvoiceNumber is blank.
        Dim desc As String = ""
        If voucherHeader IsNot Nothing Then
            desc = OverrideBlank(voucherHeader("InvoiceNumber"), "Vendor Invoice")

            log.logAppHistory(companyKey, userKey, "Purchasing", "purchasing.vouchers.edit", OverrideBlank(parms("VoucherKey"), 0), desc, , "i-purchasing")
        End If


        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds the voucher's open counts for the given user under "counts". Because it uses Add rather
    ''' than assignment, it must run at most once per request, since a second Add of the same key
    ''' would fail.
    ''' </summary>
    Public Sub getOpenCounts(ByVal key As Long, ByVal userKey As Long)
        db.RemoveParameters()
        db.AddParameter("@VoucherKey", key)
        db.AddParameter("@UserKey", userKey)
        data.Add("counts", db.ExecuteASObject("sptVoucherGetOpenCounts"))
    End Sub

    ''' <summary>
    ''' Request wrapper that returns only the applied-amount summary for the voucher, after the same
    ''' access check used by getData.
    ''' </summary>
    Public Function loadBottomSummary(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If

        data.Add("summary", loadBottomSummary(voucherKey))
        Return setResponse()

    End Function

    Public Function getConversationCount(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If
        Dim act As New WJAPP.Modules.CM.Activity

        dt = act.getConversationsForEntity("tVoucher", voucherKey)
        WJAPP.Modules.CM.Activity.removePrivate(dt, userKey, dt.Columns("EntityKey"))
        Dim dv As New DataView(dt)
        dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"

        data.Add("conversationCount", dv.Count)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Starts from the applied-amounts row of the voucher. It then adds the totals of unapplied
    ''' vendor credits and unapplied vendor prepayments, both matched on the voucher's vendor, GL
    ''' company and currency. Any exception is swallowed, so a caller can receive an empty or partly
    ''' filled object without the Unapplied fields.
    ''' </summary>
    Public Function loadBottomSummary(ByVal voucherKey As Long) As ASObject
        Dim results As New ASObject
        Try

            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)

            Dim r As DataRow = db.ExecuteDataRow("sptVoucherGetAppliedAmounts")
            results = getASObjectFromDataRow(r)

            Dim vendorKey As Long = OverrideBlank(results("VendorKey"), 0)
            Dim GLCompanyKey As Long = OverrideBlank(results("GLCompanyKey"), 0)
            Dim currencyID As String = OverrideBlank(results("CurrencyID"), "")
            Dim creditInvoice As Int32 = OverrideBlank(results("CreditInvoice"), 0)

            Dim salesTaxAmount As Double = OverrideBlank(results("SalesTaxAmount"), 0, , 2)

            Dim unappliedCreditAmount As Double = 0
            Dim unappliedPrepaymentAmount As Double = 0

            ' CreditInvoice is passed as @Side, and AppliedOnly=0 requests applied and unapplied
            ' credits alike. The loop below then keeps only the unapplied ones.
            db.RemoveParameters() 'apply credits
            db.AddParameter("@VendorKey", vendorKey)
            db.AddParameter("@VoucherKey", voucherKey)
            db.AddParameter("@Side", creditInvoice)
            db.AddParameter("@GLCompanyKey", GLCompanyKey)
            db.AddParameter("@AppliedOnly", 0)
            db.AddParameter("@CurrencyID", currencyID)
            Dim dv As DataView = db.ExecuteDataView("sptVoucherCreditGetList")
            ' Only rows whose Applied is 0 are summed. For example, unapplied amounts of 12.50 and
            ' 7.25 plus one applied row give an UnappliedCreditAmount of 19.75.
            For Each row As Object In dv
                If OverrideNull(row("Applied"), 0) = 0 Then
                    unappliedCreditAmount += OverrideNull(row("UnappliedAmount"), 0.0, 2)
                End If
            Next
            ' The total is rounded again after summing, which removes floating-point drift from
            ' adding many Double values.
            unappliedCreditAmount = Round(unappliedCreditAmount, 2)

            db.RemoveParameters()
            db.AddParameter("@VoucherKey", voucherKey)
            db.AddParameter("@GLCompanyKey", GLCompanyKey)
            db.AddParameter("@VendorKey", vendorKey)
            db.AddParameter("@CurrencyID", currencyID)
            ' Prepayments are totalled the same way as credits, with no side filter.
            dv = db.ExecuteDataView("sptVoucherGetPrepaymentsForVendor")
            For Each row As Object In dv
                If OverrideNull(row("Applied"), 0) = 0 Then
                    unappliedPrepaymentAmount += OverrideNull(row("UnappliedAmount"), 0.0, 2)
                End If
            Next
            unappliedPrepaymentAmount = Round(unappliedPrepaymentAmount, 2)
            results("UnappliedCreditAmount") = unappliedCreditAmount
            results("UnappliedPrepaymentAmount") = unappliedPrepaymentAmount
        Catch ex As Exception

        End Try

        Return results
    End Function

#End Region
    ''' <summary>
    ''' Request wrapper around the private getHeaderData. It fills voucher, summary and counts under
    ''' the normal access check.
    ''' </summary>
    Public Function getHeaderData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If

        getHeaderData(voucherKey)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns only the voucher's payments table, so the client can refresh payments without
    ''' reloading the whole voucher.
    ''' </summary>
    Public Function getPayments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If

        db.RemoveParameters()
        db.AddParameter("@VoucherKey", voucherKey)
        addTable(db.ExecuteDataTable("sptVoucherGetPayments"), "payments")

        Return setResponse()

    End Function


    ''' <summary>
    ''' Repeats getData's custom-field precedence for the header. It then adds voucher, summary and
    ''' counts with Add, so it cannot be combined with getData or getOpenCounts in the same request.
    ''' </summary>
    Private Sub getHeaderData(ByVal voucherKey As Long)
        db.RemoveParameters()
        db.AddParameter("@VoucherKey", voucherKey)
        Dim voucherHeader As ASObject = db.ExecuteASObject("sptVoucherGet")
        Dim cfm As New CFManager()

        If OverrideNull(voucherHeader("CustomFieldKey"), 0) > 0 Then
            voucherHeader("CF") = cfm.loadCF(0, CType(voucherHeader("CustomFieldKey"), Long), , userKey)
        ElseIf OverrideNull(voucherHeader("PurchaseOrderTypeKey"), 0) > 0 Then
            db.RemoveParameters()
            db.AddParameter("@PurchaseOrderTypeKey", OverrideNull(voucherHeader("PurchaseOrderTypeKey"), 0))
            Dim row As DataRow = db.ExecuteDataRow("sptPurchaseOrderTypeGet")
            voucherHeader("CF") = cfm.loadCF(OverrideNull(row("HeaderFieldsetKey"), 0), 0, , userKey)
        End If

        data.Add("voucher", voucherHeader)
        data.Add("summary", loadBottomSummary(voucherKey))
        getOpenCounts(voucherKey, userKey)


    End Sub

    ''' <summary>
    ''' Reads every tax row of the voucher's detail lines together with the sales tax name and rate.
    ''' The left joins keep lines that have no purchase order: their PurchaseOrderDetailKey becomes
    ''' 0 through isnull and POKind is null. VoucherDetailKey is repeated as LineKey so that taxes
    ''' can be matched to lines.
    ''' </summary>
    Private Function getOtherTaxes(ByVal voucherKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@voucherKey", voucherKey)
        Dim sqlText As String = "select  vdt.* "
        sqlText &= ", isnull(vd.PurchaseOrderDetailKey, 0) as PurchaseOrderDetailKey "
        sqlText &= ", vd.SourceDate "
        sqlText &= ", po.POKind "
        sqlText &= " ,vdt.VoucherDetailKey As LineKey "
        sqlText &= " ,st.SalesTaxName, st.TaxRate "
        sqlText &= " from    tVoucherDetailTax vdt (nolock)"
        sqlText &= " inner join tVoucherDetail vd (nolock) on vdt.VoucherDetailKey = vd.VoucherDetailKey"
        sqlText &= " inner join tSalesTax st (nolock) on vdt.SalesTaxKey = st.SalesTaxKey"
        sqlText &= " left outer join tPurchaseOrderDetail pod (nolock) on vd.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey"
        sqlText &= " left outer join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey"
        sqlText &= " where vd.VoucherKey = @voucherKey"
        Return db.ExecuteDataTable(CommandType.Text, sqlText)


    End Function


    ''' <summary>
    ''' Reloads the raw detail rows, without custom fields, and their taxes. The taxes query clears
    ''' and sets its own parameter.
    ''' </summary>
    Public Function getDetailData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0)
        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher,purch_viewvoucher") Then
            Return setResponseAccessDenied()
        End If

        db.RemoveParameters()
        db.AddParameter("@VoucherKey", voucherKey)
        addTable(db.ExecuteDataTable("sptVoucherDetailGetList"), "lines")
        addTable(getOtherTaxes(voucherKey), "taxes")

        Return setResponse()
    End Function

    Private Function getAddressList(ByVal vendorKey As Long) As DataTable

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", vendorKey)
        db.AddParameter("@Entity", DBNull.Value)
        db.AddParameter("@EntityKey", DBNull.Value)
        db.AddParameter("@Active", DBNull.Value)
        db.AddParameter("@AddressKey", DBNull.Value)

        dt = db.ExecuteDataTable("sptAddressGetList")

        Return dt

    End Function

    Private Function getDetailData(ByVal voucherKey As Long) As DataTable


        db.RemoveParameters()
        db.AddParameter("@VoucherKey", voucherKey)

        Return db.ExecuteDataTable("sptVoucherDetailGetList")

    End Function


    ''' <summary>
    ''' Unpaid time entries are filtered by vendor and GL company and also depend on the current
    ''' userKey.
    ''' </summary>
    Private Function getUnpaidTimeEntries(ByVal vendorKey As Long, ByVal GLCompanyKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@VendorKey", vendorKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@GLCompanyKey", GLCompanyKey)

        Return db.ExecuteDataTable("sptTimeGetUnpaid")
    End Function

    ''' <summary>
    ''' Missing VendorKey or GLCompanyKey values default to 0 before the query runs.
    ''' </summary>
    Public Function getUnpaidTimeEntries(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim vendorKey As Long = OverrideBlank(parms("VendorKey"), 0)
        Dim GLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), 0)
        addTable(getUnpaidTimeEntries(vendorKey, GLCompanyKey), "unpaidLabor")

        Return setResponse()
    End Function

#End Region


End Class

End Namespace
