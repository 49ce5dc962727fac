' Calculates or clears Avalara sales tax for a batch of invoices named in a remote request. Each
' entry point checks the request, then for each invoice key loads the invoice detail dataset. When
' the invoice is not an advance bill, it resolves a GL company key and passes either each child
' invoice or the invoice itself to a tax routine. Advance-bill invoices instead have their Avalara
' tax removed, sales tax set to zero and amounts recalculated. Both methods use the inherited db,
' parms, data and response members, so db parameters are cleared before every stored procedure
' call.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPI

Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits RemoteObjectHandler

    Public Function createAvalaraTransaction(request As ASObject) As ASObject

        ' If the request fails this check, the response is returned as is and no invoice is
        ' touched.
        If Not initRequest(request) Then
            Return response
        End If

        Dim criteria As ASObject = parms.item("criteria")

        Dim AvalaraEnabled As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)

        For Each InvoiceKey As Integer In parms.item("InvoiceKeys")

            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", InvoiceKey)
            db.AddParameter("@AllDetails", 1)
            db.AddParameter("@Platinum", 1)
            Dim ds As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
            ' The header comes from the first row of the first table, so the detail procedure must
            ' return a row for every key passed in.
            Dim dr = ds.Tables(0).Rows(0)

            Dim hdr = getASObjectFromDataRow(dr, False)

            ' A blank or zero AdvanceBill means tax is calculated; any other value takes the
            ' clearing branch.
            If OverrideBlank(hdr("AdvanceBill"), 0) = 0 Then

                Dim GLCompanyKey As Integer
                If OverrideBlank(hdr("ProjectKey"), 0) > 0 Then
                    Dim projr = getASObjectFromDataRow(GetProjectRow(OverrideBlank(hdr("ProjectKey"))), False)
                    ' The invoice's own GL company wins and the project's is the fallback. For
                    ' example, invoice blank with project 5 gives 5, and both blank gives 0.
                    GLCompanyKey = OverrideBlank(hdr("GLCompanyKey"), OverrideBlank(projr("GLCompanyKey"), 0))
                Else
                    GLCompanyKey = OverrideBlank(hdr("GLCompanyKey"), 0)
                End If

                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", hdr("InvoiceKey"))
                Dim dt = db.ExecuteDataTable("sptInvoiceGetChildren")
                ' Children are used only when the invoice has a project. Each child header
                ' replaces hdr and is taxed with the trailing flag True while still sharing the
                ' parent's dataset, so hdr ends as the last child.
                If dt.Rows.Count > 0 And OverrideBlank(hdr("ProjectKey"), 0) > 0 Then
                    For Each crow As DataRow In dt.Rows
                        hdr = getASObjectFromDataRow(GetInvoiceRow(crow("InvoiceKey")), False)
                        calculateTaxesAvalara(hdr, GLCompanyKey, criteria, ds, True)
                    Next
                Else
                    calculateTaxesAvalara(hdr, GLCompanyKey, criteria, ds)
                End If

                ' This key is overwritten on every invoice, so the response carries only the last
                ' header processed, which may be a child.
                data.Item("invoiceHeader") = hdr

            Else
                ' Tax rows are deleted and the tax is zeroed before the recalculation, so the
                ' recalculated totals exclude any earlier Avalara tax.
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.AddParameter("@SalesTaxAmount", 0)
                db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.ExecNonQuery("sptInvoiceRecalcAmounts")
            End If
        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Follows the same flow as createAvalaraTransaction but calls the fixed-fee tax routine and
    ''' does not put a header into the response data.
    ''' </summary>
    Public Function createAvalaraTransactionFixedFees(request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If

        Dim criteria As ASObject = parms.item("criteria")
        Dim AvalaraEnabled As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
        For Each InvoiceKey As Integer In parms.item("InvoiceKeys")

            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", InvoiceKey)
            db.AddParameter("@AllDetails", 1)
            db.AddParameter("@Platinum", 1)
            Dim ds As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
            Dim dr = ds.Tables(0).Rows(0)

            Dim hdr = getASObjectFromDataRow(dr, False)

            If OverrideBlank(hdr("AdvanceBill"), 0) = 0 Then
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", hdr("InvoiceKey"))

                Dim dt = db.ExecuteDataTable("sptInvoiceGetChildren")

                Dim GLCompanyKey As Integer
                If OverrideBlank(hdr("ProjectKey"), 0) > 0 Then
                    Dim projr = getASObjectFromDataRow(GetProjectRow(OverrideBlank(hdr("ProjectKey"))), False)
                    GLCompanyKey = OverrideBlank(hdr("GLCompanyKey"), OverrideBlank(projr("GLCompanyKey"), 0))
                Else
                    GLCompanyKey = OverrideBlank(hdr("GLCompanyKey"), 0)
                End If

                ' As above, children replace hdr one by one and are taxed against the parent's
                ' dataset and GL company key.
                If dt.Rows.Count > 0 And OverrideBlank(hdr("ProjectKey"), 0) > 0 Then
                    For Each crow As DataRow In dt.Rows
                        hdr = getASObjectFromDataRow(GetInvoiceRow(crow("InvoiceKey")), False)
                        calculateTaxesAvalaraFixedFees(hdr, GLCompanyKey, criteria, ds, True)
                    Next
                Else
                    calculateTaxesAvalaraFixedFees(hdr, GLCompanyKey, criteria, ds)
                End If

            Else
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.AddParameter("@SalesTaxAmount", 0)
                db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", InvoiceKey)
                db.ExecNonQuery("sptInvoiceRecalcAmounts")
            End If

        Next

        ' The response holds only what setResponse builds from the shared state, since this
        ' variant adds no invoice header.
        Return setResponse()
    End Function

End Class
End Namespace
