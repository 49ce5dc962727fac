' Serves remote requests that list, create, edit and clear affiliate commission payment batches,
' and commit invoices. Each public function runs initRequest first and returns the prepared
' response if it fails. It then checks a right and returns an access-denied response on failure.
' Next it clears the stored procedure parameters and sets its own, and it ends with setResponse.
' Request values come from parms and results go into data, both inherited, so steps within one
' request share them.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.IO

Namespace WJAPP.Modules.JaldeLio

    Public Class CommissionX : Inherits RemoteObjectHandler

        ''' <summary>
        ''' Returns the current year's batches, plus the package setup that names the edit and
        ''' delete rights the client may use.
        ''' </summary>
        Public Function loadDashboard(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            packageSetup(data, "", "bill_commissionsedit,bill_commissionsdelete", "", "", "")
            getBatch(Now.Year)
            Return setResponse()
        End Function

        ''' <summary>
        ''' batchKey is used as a year, not a row key. The current year is passed as the value for
        ''' blank input, so an empty key gives the same list as loadDashboard.
        ''' </summary>
        Public Function loadBatch(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            getBatch(u.OverrideBlank(parms.Item("batchKey"), CLng(Now.Year), ""))
            Return setResponse()
        End Function

        Private Sub getBatch(ByVal year As Long)
            d.removeParameters(False)
            d.addParameter("@Year", year, 0, 0)
            addTable(d.executeDataTable("sptAffiliatePaymentGetList"), "batches", "")
        End Sub

        ''' <summary>
        ''' Creates an empty batch, with the affiliate and check number stored as database nulls,
        ''' then attaches items to it.
        ''' </summary>
        Public Function addPayment(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            d.removeParameters(False)
            d.addParameter("@AffiliateKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
            d.addParameter("@CheckNumber", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
            d.addParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.execNonQuery("sptAffiliatePaymentInsert")
            ' The output value must be read before the parameters are cleared below. It is also
            ' returned to the client as AffiliatePaymentKey.
            data.Item("AffiliatePaymentKey") = d.getParameterValue("@oIdentity")

            d.removeParameters(False)
            d.addParameter("@AffiliatePaymentKey", data.Item("AffiliatePaymentKey"), 0, 0)
            ' Runs the same procedure as addUnpaid, so a new batch starts with the unselected
            ' items already attached.
            d.execNonQuery("sptAffiliatePaymentAddUnselected")
            Return setResponse()
        End Function

        Public Function loadPayment(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            packageSetup(data, "", "bill_commissionsedit,bill_commissionsdelete,bill_invoicing", "", "", "")
            d.removeParameters(False)
            d.addParameter("@AffiliatePaymentKey", parms.Item("AffiliatePaymentKey"), 0, 0)
            addTable(d.executeDataTable("sptAffiliatePaymentDetailGetList"), "payments", "")
            data.Item("payment") = d.executeASObject("sptAffiliatePaymentGet")
            Return setResponse()
        End Function

        Public Function updateBatch(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            d.removeParameters(False)
            d.addParameter("@AffiliatePaymentKey", SqlDbType.Int, 16, parms.Item("AffiliatePaymentKey"), 0, 0)
            d.addParameter("@AffiliateKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
            d.addParameter("@CheckNumber", SqlDbType.VarChar, 50, u.DBValue(parms.Item("CheckNumber")), 0, 0)
            d.addParameter("@PaymentDate", SqlDbType.SmallDateTime, u.DBValue(parms.Item("PaymentDate")))
            d.execNonQuery("sptAffiliatePaymentUpdate")
            Return setResponse()
        End Function

        Public Function addUnpaid(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("bill_commissions", True) Then Return setResponseAccessDenied()
            d.removeParameters(False)
            d.addParameter("@AffiliatePaymentKey", parms.Item("AffiliatePaymentKey"), 0, 0)
            d.execNonQuery("sptAffiliatePaymentAddUnselected")
            Return setResponse()
        End Function

        Public Function removeDetail(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            ' Checks the combined edit and delete right string instead of bill_commissions.
            If Not hasRight("bill_commissionsedit,bill_commissionsdelete", True) Then Return setResponseAccessDenied()
            d.removeParameters(False)
            ' 0L is supplied as the value for blank input for both keys.
            d.addParameter("@AffiliatePaymentKey", u.OverrideBlank(parms.Item("AffiliatePaymentKey"), 0L, ""), 0, 0)
            d.addParameter("@InvoiceKey", u.OverrideBlank(parms.Item("InvoiceKey"), 0L, ""), 0, 0)
            d.execNonQuery("sptAffiliatePaymentDetailDelete")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads the invoice header and lines into data. Only when a sales tax transaction ID is
        ''' present does it create the tax transaction, and only on success does it set the invoice
        ''' document date to the commission batch date.
        ''' </summary>
        Public Function commitInvoice(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            ' Package setup runs only when the request is not already marked loaded, and it runs
            ' before the rights check.
            If Not loaded("loaded") Then packageSetup(data, "", "", "", "", "")
            If Not hasRight("bill_invoicingedit", True) Then Return setResponseAccessDenied()

            Dim invoice As ASObject = parms.Item("invoice")
            d.removeParameters(False)
            ' Accepts either capitalization of the key, with InvoiceKey taking precedence. If
            ' neither is present, an empty string is sent.
            d.addParameter("@InvoiceKey", u.OverrideNull(invoice.Item("InvoiceKey"), u.OverrideNull(invoice.Item("invoiceKey"), "")), 0, 0)
            data.Item("invoiceHeader") = u.getASObjectFromDataRow(d.executeDataRow("sptInvoiceGet"), False)
            Dim l As ArrayList = d.executeArrayList("sptInvoiceLineGetList")
            data.Item("invoiceLines") = l.ToArray

            Dim avatax As New AvalaraAvaTax
            Dim taxResponse As New AvaTaxResponse(Nothing)
            ' This is a string comparison: any non-empty ID is greater than "", so a missing or
            ' empty ID skips the tax step.
            If u.OverrideNull(invoice.Item("SalesTaxTransactionID"), "") > "" Then
                taxResponse = avatax.createSalesTaxTransaction(response, True)
                If taxResponse.hasError Then
                    ' On a tax error the message goes into the response and the invoice date is
                    ' left unchanged.
                    appendError(taxResponse.errorMessage, "row", "", "")
                Else
                    d.removeParameters(False)
                    d.addParameter("@InvoiceKey", u.OverrideNull(invoice.Item("InvoiceKey"), u.OverrideNull(invoice.Item("invoiceKey"), "")), 0, 0)
                    d.addParameter("@CommissionBatchDate", invoice.Item("CommissionBatchDate"), 0, 0)
                    d.addParameter("@UserKey", userKey, 0, 0)
                    d.addParameter("@UpdatedByComponent", "jaldelio.commission.edit - commitInvoice - sptInvoiceUpdateDocDateOnCommit", 0, 0)
                    d.execNonQuery("sptInvoiceUpdateDocDateOnCommit")
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Skips writing when the PublicSiteAddress setting contains "localhost". Otherwise it
        ''' appends a timestamped line to a fixed log file.
        ''' </summary>
        Private Sub LogMessage(msg As String)
            If u.GetAppSetting("PublicSiteAddress").Contains("localhost") Then
                Return
            End If

            WriteToFile("D:\Websites\Admin Plat\platinum\jaldelio\logs\commission.wjlog", Now.ToString & " " & msg, True)
        End Sub

        ''' <summary>
        ''' With bAppend set, the text is added to the end of the file followed by a line break.
        ''' Otherwise the file is replaced by the text exactly as given.
        ''' </summary>
        Private Sub WriteToFile(sPath As String, sText As String, Optional bAppend As Boolean = False)
            Dim s As New StreamWriter(sPath, bAppend)
            If bAppend Then
                s.WriteLine(sText)
            Else
                s.Write(sText)
            End If
            s.Close()
        End Sub

    End Class

End Namespace
