' Maintains credit card charges that are stored as vouchers: it inserts and deletes voucher detail
' lines, rewrites per-line tax rows and their rolled-up totals, lists a voucher's lines, and
' deletes a whole charge. The public methods take an ASObject request and call initRequest first;
' if that fails they return the response straight away. Otherwise they read their inputs from
' parms, and errors from stored procedure return codes are collected through appendError.
' insertLine also records each project it touches in htProjectKeys. A charge created from a credit
' card entry has its attachments handed back to that entry when it is deleted; otherwise its
' attachments are deleted with it.
Imports System.Web
Imports Aspose.Pdf
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports MELVOTRO.Modules.Accounting
Imports MELVOTRO.Modules.Payables
Imports MELVOTRO.Modules.Purchasing.XO
Imports MELVOTRO.Modules.Placeholders
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Utilities.FileUtil
Imports MELVOTRO.Utilities.PDFUtil
Imports MELVOTRO.Modules.Shared
Imports WJAPI.Providers.PaymentProvider.Features
Imports MELVOTRO.Modules.Administration
Imports MELVOTRO.Modules.Projects.XO
Imports System.IO
Imports MELVOTRO.Utilities

Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


#Region "Constants"


#End Region


#Region "private methods"
    ''' <summary>
    ''' Inserts one detail line through sptVoucherDetailInsert and returns the new VoucherDetailKey,
    ''' or 0 when nothing was created. The line is first classified into a DetailKind, which only
    ''' decides whether DisplayOrder is written afterwards.
    ''' </summary>
    Private Function insertLine(ByVal item As ASObject) As Long
        Dim sSQL As String = ""

        Dim VoucherKey As Long = u.OverrideBlank(item("VoucherKey"), 0, "")
        Dim ProjectKey As Long = u.OverrideBlank(item("ProjectKey"), 0, "")
        Dim VoucherDetailKey As Long = u.OverrideBlank(item("VoucherDetailKey"), 0, "")
        Dim DetailKind As String = "lines"

        ' The tests run in order, so a PO detail key wins over SourceDate and the labor
        ' description. For example, PurchaseOrderDetailKey 57 with POKind 1 gives "ios". A POKind
        ' outside 0 to 2 leaves the kind as "lines". With no PO key but a non-empty SourceDate the
        ' kind is "ers".
        If u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, "") > 0 Then
            Select Case u.OverrideBlank(item("POKind"), 0, "")
                Case 0 ' service
                    DetailKind = "pos"
                Case 1 ' inventory
                    DetailKind = "ios"
                Case 2 ' job
                    DetailKind = "bos"
            End Select
        ElseIf u.OverrideBlank(item("SourceDate"), "").Length > 0 Then
            DetailKind = "ers"
        ElseIf u.OverrideBlank(item("ShortDescription"), "") = LABOR_LINE_DESC Then
            DetailKind = "labor"
        End If

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", System.Data.SqlDbType.Int, 16, u.OverrideBlank(item("VoucherKey"), 0, ""))
        d.AddParameter("@PurchaseOrderDetailKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, "")))
        d.AddParameter("@ClientKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClientKey"), 0, "")))
        d.AddParameter("@ProjectKey", System.Data.SqlDbType.Int, 16, u.DBValue(ProjectKey))
        d.AddParameter("@TaskKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0, "")))
        d.AddParameter("@ItemKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0, "")))
        d.AddParameter("@ClassKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0, "")))
        d.AddParameter("@ShortDescription", u.DBValue(u.OverrideBlank(item("ShortDescription"))))
        d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(item("Quantity"), 0.0, "", 4)))
        d.AddParameter("@UnitCost", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitCost"), 0.0, "", 4)))
        d.AddParameter("@UnitDescription", System.Data.SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription"))))
        d.AddParameter("@TotalCost", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("TotalCost"), 0.0, "", 2)))
        d.AddParameter("@UnitRate", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 4)))
        d.AddParameter("@Billable", System.Data.SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Billable"), 0, "")))
        d.AddParameterDec("@Markup", u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 4)))
        d.AddParameter("@BillableCost", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)))
        d.AddParameter("@ExpenseAccountKey", System.Data.SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ExpenseAccountKey"), 0, "")))
        d.AddParameter("@Taxable", System.Data.SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable"), 0, "")))
        d.AddParameter("@Taxable2", System.Data.SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable2"), 0, "")))
        d.AddParameter("@LastVoucher", System.Data.SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("LastVoucher"), 0, "")))
        d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(item("OfficeKey"), 0, "")))
        d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(item("DepartmentKey"), 0, "")))
        d.AddParameter("@CheckProject", 0)
        d.AddParameterDec("@Commission", u.DBValue(u.OverrideBlank(item("Commission"), 0.0, "", 4)))
        d.AddParameter("@GrossAmount", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)))
        d.AddParameter("@PCurrencyID", System.Data.SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")))
        d.AddParameter("@PExchangeRate", System.Data.SqlDbType.Decimal, 16, u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
        d.AddParameter("@PTotalCost", System.Data.SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)))
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptVoucherDetailInsert")
        ' Return codes -1, -2 and -3 are reported as errors -11, -12 and -13 against the incoming
        ' VoucherDetailKey. Any other negative code adds no error, but the method still falls
        ' through to return 0.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then 'SP Failed
                If d.ReturnValue = -1 Then appendError("-11", "row", u.OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                If d.ReturnValue = -2 Then appendError("-12", "row", u.OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                If d.ReturnValue = -3 Then appendError("-13", "row", u.OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
            Else
                Dim VoucherDetailKeyCreated As Long = d.GetIdentity("@oIdentity")
                ' Each project key is stored once, under its string form, so several lines on the
                ' same project add a single entry.
                If ProjectKey > 0 Then If Not htProjectKeys.Contains(ProjectKey.ToString) Then htProjectKeys.Add(ProjectKey.ToString, ProjectKey)
                ' Only plain lines take DisplayOrder from the item. PO, ERS and labor lines are
                ' left untouched by this second statement, which runs against the identity of the
                ' row just inserted.
                If DetailKind = "lines" Then
                    sSQL = "UPDATE tVoucherDetail SET DisplayOrder = " & u.OverrideBlank(item("DisplayOrder"), 1, "")
                    sSQL &= " WHERE VoucherDetailKey = " & VoucherDetailKeyCreated
                    d.RemoveParameters()
                    d.ExecNonQuery(System.Data.CommandType.Text, sSQL)
                End If

                Return VoucherDetailKeyCreated
            End If
        End If
        ' Reached when the insert reported errors or a negative return code, so 0 means no line
        ' exists for this item.
        Return 0
    End Function 'insertLine

    ''' <summary>
    ''' Deletes a line by key through sptVoucherDetailDelete, then deletes every attachment linked
    ''' to it as tVoucherDetail. On a negative return code it appends error -1 and exits before the
    ''' attachments are touched. Any exception is caught and reported with its message, so nothing
    ''' is thrown to the caller.
    ''' </summary>
    Private Sub deleteLine(ByVal voucherDetailKey As Long)
        Try
            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", voucherDetailKey)
            d.ExecNonQuery("sptVoucherDetailDelete")
            Dim lRet As Long
            If d.ReturnValue < 0 Then 'SP Failed
                lRet = d.ReturnValue
                appendError("-1", "row", voucherDetailKey, "voucherDeleteDetail")
                Exit Sub
            End If

            'after successful delete, remove linked attachments
            Dim sSQL As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'tVoucherDetail' AND EntityKey = " & voucherDetailKey
            d.RemoveParameters()
            ' The attachment lookup runs only after a successful delete. No matching rows means
            ' nothing else happens.
            Dim dv = d.ExecuteDataView(CommandType.Text, sSQL)

            Dim lAttachmentKey As Long
            If d.Populated Then
                Dim fun As New GALTEVIO.Framework.Functions
                For Each dr In dv
                    lAttachmentKey = u.OverrideNull(dr("AttachmentKey"), 0)
                    fun.DeleteAttachment(lAttachmentKey, companyKey, userKey)
                Next
            End If

        Catch ex As Exception
            appendError("Error deleting detail line " + ex.Message, "row", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the key overload, but the key comes from the item, a Nothing item is ignored,
    ''' and a failed delete is reported as error -100 tagged "voucher" instead of -1 tagged
    ''' "voucherDeleteDetail".
    ''' </summary>
    Private Sub deleteLine(ByVal item As ASObject)

        If item Is Nothing Then Exit Sub

        Dim voucherDetailKey As Long = u.OverrideBlank(item("VoucherDetailKey"), 0, "")
        Try
            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", voucherDetailKey)
            d.ExecNonQuery("sptVoucherDetailDelete")
            Dim lRet As Long
            If d.ReturnValue < 0 Then 'SP Failed
                lRet = d.ReturnValue
                appendError("-100", "row", voucherDetailKey, "voucher")
                Exit Sub
            End If

            'after successful delete, remove linked attachments
            Dim sSQL As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'tVoucherDetail' AND EntityKey = " & voucherDetailKey
            d.RemoveParameters()
            Dim dv = d.ExecuteDataView(CommandType.Text, sSQL)

            Dim lAttachmentKey As Long
            If d.Populated Then
                Dim fun As New GALTEVIO.Framework.Functions
                For Each dr In dv
                    lAttachmentKey = u.OverrideNull(dr("AttachmentKey"), 0)
                    fun.DeleteAttachment(lAttachmentKey, companyKey, userKey)
                Next
            End If

        Catch ex As Exception
            appendError("Error deleting detail line " + ex.Message, "row", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a line's tax rows from lineTaxes and then pushes the line's three tax totals to
    ''' sptVoucherDetailUpdateTaxes with RollupToHeader set to 1. The totals update runs even when
    ''' bSkipOtherTaxes is True.
    ''' </summary>
    Private Function updateTaxes(ByVal voucherDetailKey As Long, ByVal line As ASObject, ByVal lineTaxes As System.Array, Optional ByVal bSkipOtherTaxes As Boolean = False) As Boolean
        Dim lVoucherDetailKey As Long = voucherDetailKey
        Dim lVoucherKey As Long = u.OverrideBlank(line("VoucherKey"), 0, "")
        Dim sSQL As String = ""
        Dim lSalesTaxKey As Long
        Dim dSalesTaxTotal, dSalesTax1Total, dSalesTax2Total As Double

        ' The existing tax rows for the line are cleared before reinsertion, so lineTaxes must
        ' hold the full set for this line. Rows left out of it are lost.
        If Not bSkipOtherTaxes Then
            sSQL = "DELETE tVoucherDetailTax WHERE VoucherDetailKey = " & lVoucherDetailKey
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sSQL)

            For Each ocustTax In lineTaxes
                lSalesTaxKey = u.OverrideBlank(ocustTax("SalesTaxKey"), 0, "")
                dSalesTaxTotal = u.OverrideBlank(ocustTax("SalesTaxAmount"), 0.0, "", 2)
                If lVoucherDetailKey = u.OverrideBlank(ocustTax("VoucherDetailKey"), 0, "") Then
                    d.RemoveParameters()
                    d.AddParameter("@VoucherDetailKey", lVoucherDetailKey)
                    d.AddParameter("@SalesTaxKey", lSalesTaxKey)
                    d.AddParameter("@SalesTaxAmount", System.Data.SqlDbType.Money, 16, dSalesTaxTotal)
                    d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, ParameterDirection.Output)
                    d.ExecNonQuery("sptVoucherDetailTaxInsert")
                End If
            Next
        End If

        ' These totals come from the line itself, not from a sum of lineTaxes, so the caller has
        ' to send them consistent with the tax entries.
        dSalesTaxTotal = u.OverrideBlank(line("SalesTaxAmount"), 0.0, "", 2)
        dSalesTax1Total = u.OverrideBlank(line("SalesTax1Amount"), 0.0, "", 2)
        dSalesTax2Total = u.OverrideBlank(line("SalesTax2Amount"), 0.0, "", 2)

        d.RemoveParameters()
        d.AddParameter("@VoucherDetailKey", lVoucherDetailKey)
        d.AddParameter("@VoucherKey", lVoucherKey)
        d.AddParameter("@SalesTaxAmount", System.Data.SqlDbType.Money, 16, dSalesTaxTotal)
        d.AddParameter("@SalesTax1Amount", System.Data.SqlDbType.Money, 16, dSalesTax1Total)
        d.AddParameter("@SalesTax2Amount", System.Data.SqlDbType.Money, 16, dSalesTax2Total)
        d.AddParameter("@RollupToHeader", 1)
        d.ExecNonQuery("sptVoucherDetailUpdateTaxes")

    End Function

    ''' <summary>
    ''' Request entry point for tax edits: it takes dataItem and lineTaxes from parms, rewrites the
    ''' line's tax rows and totals, and then logs a "Vendor Invoice" update event against the
    ''' voucher and the line's project.
    ''' </summary>
    Public Function updateTaxes(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        Dim line As ASObject = parms("dataItem")
        Dim lineTaxes As System.Array = parms("lineTaxes")
        Dim lVoucherKey As Long = u.OverrideBlank(line("VoucherKey"), 0, "")
        Dim lVoucherDetailKey As Long = u.OverrideBlank(line("VoucherDetailKey"), 0, "")

        updateTaxes(lVoucherDetailKey, line, lineTaxes)

        f.LogEvent(userKey, "Vendor Invoice", lVoucherKey, ACTION_UPDATED, u.OverrideBlank(line("ProjectKey"), 0, ""),
                   "Taxes Updated", u.OverrideBlank(line("InvoiceNumber")), "", 0)

        Return response
    End Function

    ''' <summary>
    ''' Writes the line's Exclude1099 value directly into the detail row identified by
    ''' voucherDetailKey.
    ''' </summary>
    Private Sub updateExclude1099(ByVal voucherDetailKey As Long, ByVal line As ASObject)
        Dim dExclude1099 As Double = u.OverrideBlank(line("Exclude1099"), 0.0, "", 2)

        Dim sSQL As String = "update tVoucherDetail set Exclude1099 = " & dExclude1099 & " where VoucherDetailKey = " & voucherDetailKey
        d.ExecNonQuery(CommandType.Text, sSQL)
    End Sub

    ''' <summary>
    ''' Returns every detail row from sptVoucherDetailGetList for the requested voucher, added to
    ''' the response under "lines".
    ''' </summary>
    Public Function getDetailData(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        Dim lVoucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", lVoucherKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptVoucherDetailGetList")

        addTable(dt, "lines", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a whole credit card charge. Access is checked with the purch_usecreditcard right
    ''' before any data is read. The header is read before the delete so the log and the attachment
    ''' handling can still use its values. Attachments are either handed back to the source credit
    ''' card entry or deleted, and the event is logged and an approval notification sent only when
    ''' the delete succeeds.
    ''' </summary>
    Public Function deleteData(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response

        Dim dbsUser As DBSession = New DBSession()
        Dim sLogDescription As String = ""
        Dim drw As DataRow
        Dim sVendorID As String = ""
        Dim sInvoiceNumber As String = ""

        If checkAccess("tVoucher", u.OverrideBlank(parms("VoucherKey"), 0, ""), "purch_usecreditcard") = False Then
            Return setResponseAccessDenied()
        End If

        Dim lVoucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

        ' The user session is loaded so that LogEvent below receives the session itself, not just
        ' the user key.
        dbsUser.Load("user", userKey, False)

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", lVoucherKey)
        ' Must run before sptVoucherDeleteCC, because the invoice number, vendor ID and CCEntryKey
        ' are needed after the voucher row is gone. If no row comes back, all three stay empty or
        ' zero.
        drw = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
        If Not IsNothing(drw) Then
            sInvoiceNumber = u.OverrideNull(drw("InvoiceNumber"), "")
            sVendorID = u.OverrideNull(drw("VendorID"), "")
        End If

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", lVoucherKey)
        d.ExecNonQuery("sptVoucherDeleteCC")
        Dim lRet As Long
        If d.ReturnValue < 0 Then 'SP Failed
            lRet = d.ReturnValue
            ' Codes -1 to -4 each map to the matching error code. Any other negative code adds no
            ' error, and nothing is logged or notified.
            Select Case lRet
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case -3
                    appendError("-3", "row")
                Case -4
                    appendError("-4", "row")
            End Select
        Else
            Dim lCCEntryKey As Long = 0
            If Not IsNothing(drw) Then lCCEntryKey = u.OverrideNull(drw("CCEntryKey"), 0)
            ' A positive CCEntryKey means the charge came from a credit card entry, so its
            ' attachments are kept and moved back to it.
            If lCCEntryKey > 0 Then
                ' Only attachments in this company whose Path starts with the nine characters
                ' "tCCEntry_" and whose EntityKey is the voucher are moved. For example, with
                ' CCEntryKey 42 and voucher 900 they become tCCEntry / 42, and other attachments
                ' on voucher 900 are not touched by this statement.
                Dim sSQL As String = "UPDATE tAttachment Set AssociatedEntity = 'tCCEntry', EntityKey = " & lCCEntryKey & " " &
                    "WHERE CompanyKey = " & companyKey & " And SUBSTRING(Path, 1, 9) = 'tCCEntry_' AND EntityKey = " & lVoucherKey
                d.ExecNonQuery(System.Data.CommandType.Text, sSQL)
            Else
                deleteAttachments(lVoucherKey)
            End If

            sLogDescription = "Credit Card Charge was deleted"
            ' The invoice number is added to the description only when the header row supplied
            ' one.
            If sInvoiceNumber <> "" Then
                sLogDescription = "Credit Card Charge " & sInvoiceNumber & " was deleted"
            End If
            f.LogEvent(dbsUser, "Credit Card Charge", lVoucherKey, ACTION_DELETED, 0, sLogDescription, sInvoiceNumber, sVendorID, 0)

            u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.CreditCard, lVoucherKey, "deleted")
        End If


        ' voucherKey is added to the response on both the success and the failure path, so the
        ' caller always gets back which charge the request was about.
        data.Add("voucherKey", lVoucherKey)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes, one at a time, each attachment listed by sptVoucherGetAttachments for the voucher.
    ''' When the list is empty, nothing is deleted.
    ''' </summary>
    Private Sub deleteAttachments(ByVal voucherKey As Long)
        Dim fun As New GALTEVIO.Framework.Functions
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        Dim dv As DataView = d.ExecuteDataView("sptVoucherGetAttachments")
        Dim lAttachmentKey As Long
        If d.Populated Then
            For Each dr In dv
                lAttachmentKey = u.OverrideNull(dr("AttachmentKey"), 0)
                fun.DeleteAttachment(lAttachmentKey, companyKey, userKey)
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
