' Maintains the detail lines of a vendor voucher and the taxes, line numbers and approver that
' depend on them, working through the shared data helper d. insertLine works out what kind of line
' it has, inserts it with sptVoucherDetailInsert and then runs follow-up steps that need the new
' identity. The deleteLine overloads remove a row and then its attachments. The public request
' methods call initRequest, then checkAccess on the voucher, then write and return response. Every
' database call starts with d.RemoveParameters, because d keeps its parameter collection between
' calls and stale parameters would leak into the next command.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Math
Imports MELVOTRO
Imports System.Web.Script.Serialization
Imports System.Web
Imports MELVOTRO.MelvoTro
Imports GALTEVIO.Framework.u
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits TransactionEntryBase





    ''' <summary>
    ''' Inserts one line and returns its new VoucherDetailKey. It returns 0 if d reports errors or
    ''' the procedure returns a negative code. Failures are recorded with appendError under the
    ''' client's VoucherDetailKey, so the caller can match them to the row it sent.
    ''' </summary>
    Private Function insertLine(ByVal item As ASObject) As Long

        Dim query As String = ""

        ' first - lets load the parameters we need to insert this row in PO
        Dim voucherKey As Long = OverrideBlank(item("VoucherKey"), 0)
        Dim projectKey As Long = OverrideBlank(item("ProjectKey"), 0)
        Dim voucherDetailKey As Long = OverrideBlank(item("VoucherDetailKey"), 0)
        ' The type defaults to "lines" and the checks run in priority order: a purchase order link
        ' wins over SourceDate, which wins over the labor description. For example,
        ' PurchaseOrderDetailKey 5 with POKind 1 gives "ios" even when SourceDate is set. With
        ' POKind 3, no case matches and the line stays "lines".
        Dim lineType As String = "lines"

        If OverrideBlank(item("PurchaseOrderDetailKey"), 0) > 0 Then
            Select Case OverrideBlank(item("POKind"), 0)
                Case 0
                    lineType = "pos"
                Case 1
                    lineType = "ios"
                Case 2
                    lineType = "bos"
            End Select
        ElseIf OverrideBlank(item("SourceDate"), "").Length > 0 Then
            ' consider this like an expenser report
            lineType = "ers"

        ElseIf OverrideBlank(item("ShortDescription"), "") = LABOR_LINE_DESC Then
            lineType = "labor"
        End If

        ' Clears any parameters left over from the previous command on the shared helper before
        ' building the insert.
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, 16, OverrideBlank(item("VoucherKey"), 0, ""))
        d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("PurchaseOrderDetailKey"), 0, "")))


        d.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClientKey"), 0, "")))
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(projectKey))
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("TaskKey"), 0, "")))
        d.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ItemKey"), 0, "")))
        d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ClassKey"), 0, "")))
        d.AddParameter("@ShortDescription", DBValue(OverrideBlank(item("ShortDescription"))))
        d.AddParameterDec("@Quantity", DBValue(OverrideBlank(item("Quantity"), 0.0, "", 4)))
        d.AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitCost"), 0.0, "", 4)))
        d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBValue(OverrideBlank(item("UnitDescription"))))
        d.AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("TotalCost"), 0.0, "", 2)))
        d.AddParameter("@UnitRate", SqlDbType.Money, 16, DBValue(OverrideBlank(item("UnitRate"), 0.0, "", 4)))
        d.AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(item("Billable"), 0, ""))))
        d.AddParameterDec("@Markup", DBValue(OverrideBlank(item("Markup"), 0.0, "", 4)))
        d.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("BillableCost"), 0.0, "", 2)))
        d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(item("ExpenseAccountKey"), 0)))

        d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(item("Taxable"), 0, ""))))
        d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(item("Taxable2"), 0, ""))))

        d.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, DBValue(CObj(OverrideBlank(item("LastVoucher"), 0, ""))))
        d.AddParameter("@OfficeKey", DBValue(OverrideBlank(item("OfficeKey"), 0)))
        d.AddParameter("@DepartmentKey", DBValue(OverrideBlank(item("DepartmentKey"), 0)))

        d.AddParameter("@CheckProject", 1)	' by default the labor entries are project specific

        d.AddParameterDec("@Commission", DBValue(OverrideBlank(item("Commission"), 0.0, "", 4)))

        d.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(item("GrossAmount"), 0.0, "", 2)))
        d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(item("PCurrencyID"), "")))
        ' A blank exchange rate falls back to 1.0. Unlike the neighbouring amounts, it is passed
        ' without DBValue.
        d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
        d.AddParameter("@PTotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(item("PTotalCost"), 0.0, "", 2)))

        ' Registers the output parameter that GetIdentity reads after a successful insert.
        d.AddIdentity("@oIdentity")

        d.ExecNonQuery("sptVoucherDetailInsert")

        ' If d itself logged errors, nothing is appended here and the method ends with 0.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then  ' an error occured

                ' Return codes -1 to -4 map to error codes -11 to -14. Any other negative code
                ' appends nothing but still returns 0.
                If d.ReturnValue = -1 Then
                    appendError("-11", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                ElseIf d.ReturnValue = -2 Then
                    appendError("-12", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                ElseIf d.ReturnValue = -3 Then
                    appendError("-13", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                ElseIf d.ReturnValue = -4 Then
                    appendError("-14", "row", OverrideBlank(item("VoucherDetailKey"), 0, ""), "voucherInsertDetail")
                End If

            Else

                Dim detailKey As Long = d.GetIdentity("@oIdentity")

                ' line has been inserted....

                If projectKey > 0 Then
                    ' htProjectKeys collects each distinct project touched across the inserted
                    ' lines, keyed by its string form. A repeated project is stored only once, and
                    ' a ProjectKey of 0 is never stored.
                    If Not htProjectKeys.Contains(projectKey.ToString) Then
                        htProjectKeys.Add(projectKey.ToString, projectKey)
                    End If
                End If

                ' set Display Order
                If lineType = "lines" Then
                    d.RemoveParameters()
                    d.AddParameter("@displayOrder", OverrideBlank(item("DisplayOrder"), 1, ""))
                    d.AddParameter("@voucherDetailKey", detailKey)
                    query = "UPDATE tVoucherDetail SET DisplayOrder = @displayOrder"
                    query &= " WHERE VoucherDetailKey = @voucherDetailKey"
                    d.ExecNonQuery(CommandType.Text, query, True)
                End If

                ' Custom fields are saved only when validate succeeds. If it fails, the line stays
                ' inserted and its custom fields are skipped without an error.
                If item("CF_Detail") IsNot Nothing Then
                    Dim cfm As CFManager = New CFManager()
                    If cfm.validate(item("CF_Detail"), False) Then
                        cfm.save(item("CF_Detail"), "VI_Detail", detailKey, userKey)
                    End If
                End If
                Return detailKey

            End If

        End If

        Return 0

    End Function


    ''' <summary>
    ''' Deletes one line by key. Its attachments are deleted afterwards only when the procedure
    ''' did not return a negative value. Exceptions are caught and appended, so the caller continues with
    ''' other lines.
    ''' </summary>
    Private Sub deleteLine(ByVal voucherDetailKey As Long)
        Dim attachmentKey As Long


        Try

            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", voucherDetailKey)
            d.ExecNonQuery("sptVoucherDetailDelete")

            ' The procedure's code is not reported, only "-1" with the key. On a negative return
            ' the attachments are left in place.
            If d.ReturnValue < 0 Then
                Dim rtn As Long = d.ReturnValue
                appendError("-1", "row", voucherDetailKey, "voucherDeleteDetail")
                Exit Sub
            End If
            d.RemoveParameters()
            d.AddParameter("@voucherDetailKey", voucherDetailKey)
            ' Attachments are linked by entity name and key, not by a foreign key, so they must be
            ' looked up and deleted one by one after the row is gone.
            Dim attachmentQuery As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'tVoucherDetail' AND EntityKey = @voucherDetailKey"
            Dim attachmentData As DataView = d.ExecuteDataView(CommandType.Text, attachmentQuery)
            ' d.Populated guards the loop, so a lookup with no rows deletes nothing.
            If d.Populated Then
                Dim attachmentFunctions As New GALTEVIO.Framework.Functions
                Dim attachmentItem
                For Each attachmentItem In attachmentData
                    attachmentKey = OverrideNull(attachmentItem("AttachmentKey"), 0)
                    ' Each attachment is removed with the current companyKey and userKey.
                    attachmentFunctions.DeleteAttachment(attachmentKey, companyKey, userKey)
                Next
            End If

        Catch ex As Exception
            appendError("Error deleting detail line " & ex.Message, "row")
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the key overload, but the key comes from the item and failures are reported as
    ''' "-100" under "voucher". A Nothing item returns at once. A blank key becomes 0 and is still
    ''' sent to the delete procedure.
    ''' </summary>
    Private Sub deleteLine(ByVal item As ASObject)

        If item Is Nothing Then Exit Sub

        Dim rtn As Long

        Dim voucherDetailKey As Long = OverrideBlank(item("VoucherDetailKey"), 0, "")
        Dim attachmentKey As Long

        Try


            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", voucherDetailKey)
            d.ExecNonQuery("sptVoucherDetailDelete")

            If d.ReturnValue < 0 Then
                rtn = d.ReturnValue
                appendError("-100", "row", voucherDetailKey, "voucher")
                Exit Sub
            End If

            d.RemoveParameters()
            d.AddParameter("VoucherDetailKey", voucherDetailKey)
            Dim attachmentQuery As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'tVoucherDetail' AND EntityKey = @VoucherDetailKey"
            Dim attachmentData As DataView = d.ExecuteDataView(CommandType.Text, attachmentQuery)
            If d.Populated Then
                Dim attachmentFunctions As New GALTEVIO.Framework.Functions
                Dim attachmentItem
                For Each attachmentItem In attachmentData
                    attachmentKey = OverrideNull(attachmentItem("AttachmentKey"), 0)
                    attachmentFunctions.DeleteAttachment(attachmentKey, companyKey, userKey)
                Next

            End If

        Catch ex As Exception
            appendError("Error deleting detail line " & ex.Message, "row")
        End Try

    End Sub

    'update the specific taxes for this invoice line
    Private Function updateTaxes(ByVal voucherDetailKey As Long, ByVal line As ASObject, ByVal lineTaxes As Array, Optional ByVal bSkipOtherTaxes As Boolean = False) As Boolean

        ' we need to add taxes to the given voucher detail that is represented by this line
        Dim dVDKey As Long = voucherDetailKey
        ' The voucher key comes from the line itself and is used only for the header rollup at the
        ' end.
        Dim dVKey As Long = OverrideBlank(line("VoucherKey"), 0, "")
        Dim query As String = ""
        Dim stkey As Long
        Dim lineVDKey As Long
        Dim dTax As Double

        ' When bSkipOtherTaxes is True, the stored per-tax rows are left untouched and only the
        ' line's three tax totals are written and rolled up.
        If Not bSkipOtherTaxes Then

            ' delete and re-add tax/detail row for this key
            d.RemoveParameters()
            d.AddParameter("@voucherDetailKey", dVDKey)
            ' Deleting every tax row for the line before reinserting means lineTaxes replaces the
            ' whole set. A tax missing from the array is removed, and calling twice does not
            ' create duplicate rows.
            query = "DELETE tVoucherDetailTax WHERE VoucherDetailKey = @voucherDetailKey"
            d.ExecNonQuery(CommandType.Text, query, True)

            ' lets run through the taxes we have
            Dim lt As Object
            For Each lt In lineTaxes

                ' we have a STKey and Tax amount attached

                stkey = OverrideBlank(lt("SalesTaxKey"), 0, "")
                dTax = OverrideBlank(lt("SalesTaxAmount"), 0.0, "", 2)
                lineVDKey = OverrideBlank(lt("VoucherDetailKey"), 0, "")

                ' is it for this voucherDetailKey
                If dVDKey = lineVDKey Then
                    d.RemoveParameters()
                    d.AddParameter("@VoucherDetailKey", dVDKey)
                    d.AddParameter("@SalesTaxKey", stkey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, dTax)
                    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

                    d.ExecNonQuery("sptVoucherDetailTaxInsert")
                End If
            Next

        End If

        ' lets update the tax info on this item and roll up to header
        dTax = OverrideBlank(line("SalesTaxAmount"), 0.0, "", 2)
        ' The overall tax amount and the two specific tax amounts come from the line, rounded
        ' through OverrideBlank, with blanks becoming 0.
        Dim dTax1 As Double = OverrideBlank(line("SalesTax1Amount"), 0.0, "", 2)
        Dim dTax2 As Double = OverrideBlank(line("SalesTax2Amount"), 0.0, "", 2)

        d.RemoveParameters()
        d.AddParameter("@VoucherDetailKey", dVDKey)
        d.AddParameter("@VoucherKey", dVKey)
        d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, dTax)
        d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, dTax1)
        d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, dTax2)
        ' Sending 1 asks sptVoucherDetailUpdateTaxes to roll the line amounts up to the voucher
        ' header as well.
        d.AddParameter("@RollupToHeader", 1)

        d.ExecNonQuery("sptVoucherDetailUpdateTaxes")


    End Function

    ''' <summary>
    ''' Request entry point for tax edits on one line. It returns the refreshed voucher tax table,
    ''' so the client does not need a second call.
    ''' </summary>
    Public Function updateTaxes(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If

        ' get the line item
        Dim line As ASObject = parms("dataItem")
        Dim lineTaxes As Array = parms("lineTaxes")
        Dim vKey As Long = OverrideBlank(line("VoucherKey"), 0, "")
        Dim detailKey As Long = OverrideBlank(line("VoucherDetailKey"), 0, "")

        ' Access is checked against the voucher, not the line, so the next query confirms the line
        ' belongs to that voucher.
        If Not checkAccess("tVoucher", vKey) Then
            ' return it
            Return setResponseAccessDenied()
        End If

        ' Without this check, a line key from another voucher could be paired with a voucher the
        ' user may access. Missing or foreign lines get the same access-denied response.
        d.RemoveParameters()
        d.AddParameter("@voucherDetailKey", detailKey)
        d.AddParameter("@voucherKey", vKey)
        Dim lineQuery As String = "SELECT VoucherDetailKey FROM tVoucherDetail (NOLOCK) WHERE VoucherDetailKey = @voucherDetailKey AND VoucherKey = @voucherKey"
        Dim lineData As DataView = d.ExecuteDataView(CommandType.Text, lineQuery)
        If lineData Is Nothing OrElse lineData.Count = 0 Then
            Return setResponseAccessDenied()
        End If

        ' Called with the default bSkipOtherTaxes, so the line's tax rows are fully replaced
        ' before the totals roll up.
        updateTaxes(detailKey, line, lineTaxes)
        f.LogEvent(userKey, "Vendor Invoice", vKey, Voucher.ACTION_UPDATED, OverrideBlank(line("ProjectKey"), 0), "Taxes Updated", OverrideBlank(line("InvoiceNumber")))
        ' After the rollup, the voucher's tax rows are reloaded and added to the response as the
        ' "taxes" table.
        addTable(getOtherTaxes(OverrideBlank(line("VoucherKey"), 0, "")), "taxes")

        Return response
    End Function

    Public Function updateLineNumber(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If

        ' Access is checked only for the voucher. Each line update below is then limited to that
        ' voucher's rows.
        Dim vKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
        If Not checkAccess("tVoucher", vKey) Then
            ' return it
            Return setResponseAccessDenied()
        End If

        Dim voucherDetails As Array = parms("voucherDetails")
        Dim query As String = ""

        ' Because the WHERE clause also matches VoucherKey, a detail key belonging to another
        ' voucher updates no rows and raises no error. Blank line numbers are written as 0.
        For Each line As Object In voucherDetails
            d.RemoveParameters()
            d.AddParameter("@lineNumber", OverrideBlank(line("LineNumber"), 0, ""))
            d.AddParameter("@voucherDetailKey", OverrideBlank(line("VoucherDetailKey"), 0, ""))
            d.AddParameter("@voucherKey", vKey)
            query = "UPDATE tVoucherDetail SET LineNumber = @lineNumber WHERE VoucherDetailKey = @voucherDetailKey AND VoucherKey = @voucherKey"
            d.ExecNonQuery(CommandType.Text, query, True)
        Next
        Return setResponse()
    End Function
    Public Function setApprover(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If

        Dim vKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
        If Not checkAccess("tVoucher", vKey) Then
            ' return it
            Return setResponseAccessDenied()
        End If

        ' A blank ApprovedByKey becomes 0, and that 0 is written to the voucher as-is.
        Dim approvedByKey As Long = OverrideBlank(parms("ApprovedByKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@approvedByKey", approvedByKey)
        d.AddParameter("@voucherKey", vKey)
        Dim query As String = "update tVoucher set ApprovedByKey = @approvedByKey where VoucherKey = @voucherKey"
        ' The update is a plain text command. The response is set without checking how many rows
        ' changed.
        d.ExecNonQuery(CommandType.Text, query, True)
        Return setResponse()

    End Function
    ''' <summary>
    ''' Builds a mapping record that pairs a client-side key with the key the database assigned,
    ''' always tagged with the "lines" table.
    ''' </summary>
    Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject

        Dim inv As New ASObject()
        inv("table") = "lines"
        inv("NewKey") = newKey
        inv("OldKey") = oldKey
        Return inv
    End Function

End Class
End Namespace
