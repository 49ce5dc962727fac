' Calculates sales tax for one invoice through AvaTax during mass billing and writes the results
' back to the invoice tables. calculateTaxesAvalara gathers the company and client addresses. It
' tags each expense item, time item and uncovered manual line with a tax code from
' sptAvalaraTaxCodeGetHierarchy, stores them on the shared data object and calls AvalaraAvaTax to
' create the transaction. Each returned tax detail is mapped to a sales tax record and stored as
' InvoiceTaxAvalara and InvoiceLineTax rows. The details are summed per invoice line, and then the
' line and invoice totals are updated. A missing address, tax code or sales tax record deletes the
' invoice and returns an error response instead.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPI
Imports System.Data.Sql
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Exposes the field f. calculateTaxesAvalara uses it to fetch company, client and project
    ''' addresses.
    ''' </summary>
    Private ReadOnly Property oCompany As GALTEVIO.Framework.Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' Exposes the field d. Every stored procedure call below goes through this one shared
    ''' instance, and each parameter list is preceded by RemoveParameters.
    ''' </summary>
    Private ReadOnly Property oData As GALTEVIO.Framework.DAL
        Get
            Return d
        End Get
    End Property
#Region "AVALARA INTEGRATION"
    ''' <summary>
    ''' Works on one invoice. ds must hold invoice lines in Tables(1), time items in Tables(2) and
    ''' expense items in Tables(3). The method returns response on success or when AvaTax reports an
    ''' error. It returns setResponse() after deleting the invoice when any lookup fails.
    ''' splitBillInvoice only changes which recalculation procedure runs at the end.
    ''' </summary>
    Private Function calculateTaxesAvalara(ByVal invoice As ASObject, ByVal glCompanyKey As Integer, ByVal criteria As ASObject, ByVal ds As DataSet, Optional ByVal splitBillInvoice As Boolean = False) As ASObject
        ' Maps each InvoiceLineKey to that invoice line's own object. Its TotalTaxes field is the
        ' per-line running tax sum written back once all details are processed.
        Dim totalTaxes As Hashtable = New Hashtable
        Dim salesTaxKey As Integer

        Dim clientAddress As ASObject

        ' Despite its name, this collects the InvoiceLineKey of every line already represented by
        ' an expense or time item, so the manual-line pass skips those lines.
        Dim listOfInvoiceLineIDinError As New ArrayList


        ' Used by every delete-on-failure branch and by all writes, so it must be valid before any
        ' lookup.
        Dim invoiceKey As Integer = invoice.Item("InvoiceKey")

        Dim companyAddress As ASObject = oCompany.GetCompanyAddress(glCompanyKey, companyKey)

        ' Without a company address there is no origin for the tax calculation, so the invoice is
        ' deleted and -701 reported. The same delete-and-return pattern repeats for every failure
        ' below.
        If companyAddress Is Nothing OrElse (companyAddress.Count()) = 0 Then
            oData.RemoveParameters()
            oData.AddParameter("@InvoiceKey", invoiceKey)
            oData.AddParameter("@RemoveActionLogRecord", 1)
            oData.ExecNonQuery("sptInvoiceDelete")
            appendError("-701", "row")
            Return setResponse()
        Else
            ''''''''''''''''''''''''''''''''''''
            'get all address info needed for tax calculation and pass it to the function of AVA
            ''''''''''''''''''''''''''''''''''''
            'Get client Address
            clientAddress = oCompany.GetClientAddress(invoice.Item("ClientKey"))
            ' A missing client address deletes the invoice the same way and reports -702.
            If clientAddress Is Nothing OrElse (clientAddress.Count()) = 0 Then
                oData.RemoveParameters()
                oData.AddParameter("@InvoiceKey", invoiceKey)
                oData.AddParameter("@RemoveActionLogRecord", 1)
                oData.ExecNonQuery("sptInvoiceDelete")
                appendError("-702", "row")
                Return setResponse()

            Else
                ' Addresses, the header and the item arrays are placed on the shared data object
                ' before the AvaTax transaction is created.
                data.Item("fromAddress") = companyAddress
                data.Item("toAddress") = clientAddress

                data.Item("invoiceHeader") = invoice
                'get data ready from ds as arrays
                Dim invoiceLines As Array = u.getArrayFromDataTable(ds.Tables(1))
                data.Item("invoiceLines") = invoiceLines
                Dim timeItems As Array = u.getArrayFromDataTable(ds.Tables(2))
                Dim expenseItems As Array = u.getArrayFromDataTable(ds.Tables(3))

                ' Seeds TotalTaxes at 0 on each distinct invoice line. If a line key repeats in
                ' Tables(1), only the first object is kept.
                For Each lin In invoiceLines
                    'in the AVA tax calculation code, the tax for invoiceline are totaled
                    If Not totalTaxes.Contains(lin("InvoiceLineKey")) Then
                        lin("TotalTaxes") = 0
                        totalTaxes.Add(lin("InvoiceLineKey"), lin)
                    End If
                Next
                ' Each expense item must resolve to a non-empty Avalara tax code for its client,
                ' project, task and billed item. A single failure aborts the whole invoice with
                ' -706.
                For Each lineItem As Object In expenseItems


                    oData.RemoveParameters()
                    oData.AddParameter("@ClientKey", lineItem("ClientKey"))
                    oData.AddParameter("@ProjectKey", lineItem("ProjectKey"))
                    oData.AddParameter("@TaskKey", lineItem("TaskKey"))
                    oData.AddParameter("@Entity", lineItem("Type"))
                    oData.AddParameter("@EntityKey", lineItem("BilledItem"))
                    Dim heirarchyRow As DataRow = oData.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If heirarchyRow Is Nothing OrElse u.OverrideNull(heirarchyRow.Item("AvalaraTaxCode")) = "" Then
                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceKey", invoiceKey)
                        oData.AddParameter("@RemoveActionLogRecord", 1)
                        oData.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706", "row")
                        Return setResponse()
                    End If
                    ' Ref1 and Ref2 record the level at which the tax code was found. The item's
                    ' own type and billed item are passed as the fallbacks.
                    lineItem("Ref1") = u.OverrideBlank(heirarchyRow("Level"), lineItem("Type"))
                    lineItem("Ref2") = u.OverrideBlank(heirarchyRow("LevelKey"), lineItem("BilledItem"))
                    lineItem("AvalaraTaxCode") = heirarchyRow("AvalaraTaxCode")
                    lineItem("Entity") = lineItem("Type")
                    ' The Key set next joins InvoiceLineKey and KeyFld with a pipe. Tax results
                    ' are later split on '|' into a line key and an item key, so neither part
                    ' should contain a pipe.
                    lineItem("EntityKey") = lineItem("BilledItem")
                    ' override logic per line item
                    lineItem("Key") = lineItem("InvoiceLineKey") & "|" & lineItem("KeyFld")

                    'to handle project tax address. 
                    If u.OverrideBlank(lineItem("ProjectKey"), 0) > 0 Then
                        ' An item that belongs to a project gets that project's address as its own
                        ' tax address.
                        lineItem("TaxAddress") = oCompany.GetProjectAddress(lineItem("ProjectKey"))
                    End If
                    ' Marks the invoice line as covered so it is not also sent as a manual line.
                    If Not listOfInvoiceLineIDinError.Contains(lineItem("InvoiceLineKey")) Then
                        listOfInvoiceLineIDinError.Add(lineItem("InvoiceLineKey"))
                    End If
                Next
                data.Item("expenses") = expenseItems

                Dim i As Integer = 1


                ' Time items go through the same lookup, with the entity fixed to tService and the
                ' billed service as the entity key. No client key is passed for them.
                For Each lineItem As Object In timeItems
                    oData.RemoveParameters()
                    oData.AddParameter("@ProjectKey", lineItem("ProjectKey"))
                    oData.AddParameter("@TaskKey", lineItem("TaskKey"))
                    oData.AddParameter("@Entity", "tService")
                    oData.AddParameter("@EntityKey", lineItem("BilledService"))
                    Dim heirarchyRow As DataRow = oData.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    ' A missing row or a blank tax code for any time item also deletes the invoice
                    ' with -706.
                    If heirarchyRow Is Nothing OrElse u.OverrideNull(heirarchyRow.Item("AvalaraTaxCode")) = "" Then
                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceKey", invoiceKey)
                        oData.AddParameter("@RemoveActionLogRecord", 1)
                        oData.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706", "row")
                        Return setResponse()
                    End If
                    lineItem("Ref1") = u.OverrideBlank(heirarchyRow("Level"), "tService")
                    lineItem("Ref2") = u.OverrideBlank(heirarchyRow("LevelKey"), lineItem("BilledService"))
                    lineItem("AvalaraTaxCode") = heirarchyRow("AvalaraTaxCode")
                    lineItem("Entity") = "tService"
                    lineItem("EntityKey") = lineItem("BilledService")
                    ' The Key pairs the invoice line with the TimeKey string in upper case.
                    lineItem("Key") = lineItem("InvoiceLineKey") & "|" & lineItem("TimeKey").ToString.ToUpper
                    'update project when existing
                    If u.OverrideBlank(lineItem("ProjectKey"), 0) > 0 Then
                        lineItem("TaxAddress") = oCompany.GetProjectAddress(lineItem("ProjectKey"))
                    End If
                    i = i + 1
                    If Not listOfInvoiceLineIDinError.Contains(lineItem("InvoiceLineKey")) Then
                        listOfInvoiceLineIDinError.Add(lineItem("InvoiceLineKey"))
                    End If
                Next
                data.Item("labor") = timeItems

                'collect the manual lines that are not covered by labor or expense items

                Dim manualLines As New ArrayList
                ' A manual line is sent only if no expense or time item covers it and its LineType
                ' is 2, with 1 assumed when blank. Any other uncovered line is not sent for tax.
                For Each lin As Object In invoiceLines
                    If Not listOfInvoiceLineIDinError.Contains(lin("InvoiceLineKey")) Then
                        If u.OverrideBlank(lin("LineType"), 1) = 2 Then
                            oData.RemoveParameters()
                            oData.AddParameter("@ClientKey", lin("ClientKey"))
                            oData.AddParameter("@ProjectKey", lin("ProjectKey"))
                            oData.AddParameter("@TaskKey", lin("TaskKey"))

                            ' A RetainerKey above 0 makes the retainer the tax-code entity.
                            ' Otherwise the line's own Entity is used, with MN as the fallback.
                            If u.OverrideBlank(lin("RetainerKey"), 0) > 0 Then
                                oData.AddParameter("@Entity", "tRetainer")
                                oData.AddParameter("@EntityKey", lin("RetainerKey"))
                            Else
                                oData.AddParameter("@Entity", u.OverrideBlank(lin("Entity"), "MN"))
                                oData.AddParameter("@EntityKey", u.OverrideBlank(lin("EntityKey")))
                            End If
                            ' Uses the same hierarchy procedure and the same -706 failure as the
                            ' expense and time passes.
                            Dim heirarchyRow As DataRow = oData.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                            If heirarchyRow Is Nothing OrElse u.OverrideNull(heirarchyRow.Item("AvalaraTaxCode")) = "" Then
                                oData.RemoveParameters()
                                oData.AddParameter("@InvoiceKey", invoiceKey)
                                oData.AddParameter("@RemoveActionLogRecord", 1)
                                oData.ExecNonQuery("sptInvoiceDelete")
                                appendError("-706", "row")
                                Return setResponse()
                            End If
                            ' Ref1 and Ref2 repeat the same retainer-or-entity choice as the
                            ' fallback when the hierarchy row gives no level.
                            lin("Ref1") = u.OverrideBlank(heirarchyRow("Level"), If(u.OverrideBlank(lin("RetainerKey"), 0) > 0, "tRetainer", u.OverrideBlank(lin("Entity"), "MN")))
                            lin("Ref2") = u.OverrideBlank(heirarchyRow("LevelKey"), If(u.OverrideBlank(lin("RetainerKey"), 0) > 0, lin("RetainerKey"), u.OverrideBlank(lin("EntityKey"))))
                            lin("AvalaraTaxCode") = heirarchyRow("AvalaraTaxCode")
                            If u.OverrideBlank(lin("RetainerKey"), 0) > 0 Then
                                lin("Entity") = "tRetainer"
                                lin("EntityKey") = lin("RetainerKey")
                            Else
                                lin("Entity") = u.OverrideBlank(lin("Entity"), "MN")
                                lin("EntityKey") = lin("EntityKey")
                            End If
                            lin("Key") = lin("InvoiceLineKey") & "|" & u.OverrideBlank(lin("EntityKey"), lin("InvoiceOrder"))
                            'to handle project tax address. 
                            If u.OverrideBlank(lin("ProjectKey"), 0) > 0 Then
                                lin("TaxAddress") = oCompany.GetProjectAddress(lin("ProjectKey"))
                            End If

                            If Not listOfInvoiceLineIDinError.Contains(lin("InvoiceLineKey")) Then
                                listOfInvoiceLineIDinError.Add(lin("InvoiceLineKey"))
                            End If

                            manualLines.Add(lin)
                        End If
                    End If
                Next

                ' Manual lines are stored as an array, like the expense and labor arrays.
                data.Item("manualLines") = manualLines.ToArray()
                Dim avaTax As New AvalaraAvaTax(companyKey, userKey, glCompanyKey)
                Dim avaTaxResponse As New GALTEVIO.Framework.AvaTaxResponse
                ' Creates the AvaTax transaction for document type tInvoice. The result carries
                ' the payload in resp, plus hasError and errorMessage.
                avaTaxResponse = avaTax.createSalesTaxTransactionDORLEMEX(response, "tInvoice", 0)

                'clean up existing avalara tax data of the invoice
                oData.RemoveParameters()
                oData.AddParameter("@InvoiceKey", invoiceKey)
                ' Existing Avalara tax rows are deleted before the error check. If AvaTax returns
                ' an error, the invoice is left with no Avalara tax rows.
                oData.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

                ' Tax rows are written only when AvaTax reported no error and no message.
                ' Otherwise the method returns response and leaves the line and invoice totals
                ' untouched.
                If u.OverrideBlank(avaTaxResponse.errorMessage) = "" And avaTaxResponse.hasError = False Then
                    'loop through response lines coming back from ava
                    For Each responselineItem In avaTaxResponse.resp("lines")

                        ' A response line can carry several jurisdiction details, and each detail
                        ' produces its own set of rows.
                        For Each taxDetail In responselineItem("details")

                            ' Converts the fractional rate to a percentage. For example, 0.0625
                            ' becomes 6.25.
                            Dim Rate As Decimal = taxDetail("rate") * 100

                            ' split ref1 and ref2 back of Key column so we can append it to invoice line table
                            Dim lineItemRefs As Array = responselineItem("itemCode").Split("|")
                            ' itemCode is split on '|'. The first part is the entity, and the
                            ' second part must convert to Integer as the entity key.
                            Dim Ref1 As String = lineItemRefs(0)


                            Dim Ref2 As Integer = lineItemRefs(1)


                            ' lineNumber is split the same way, in the same "InvoiceLineKey|key"
                            ' form as the Key values built above.
                            Dim lineNumberRefs As Array = responselineItem("lineNumber").Split("|")
                            Dim InvoiceLineKey As Integer = lineNumberRefs(0)


                            Dim Key As String = lineNumberRefs(1)

                            'set salestax row
                            oData.RemoveParameters()
                            oData.AddParameter("@CompanyKey", companyKey)
                            oData.AddParameter("@AvalaraTaxCode", responselineItem("taxCode"))
                            oData.AddParameter("@TaxName", taxDetail("taxName"))
                            ' The rate is passed as a decimal with precision 24 and scale 12, so
                            ' percentages keep twelve fractional digits.
                            oData.AddParameter("@TaxRate", SqlDbType.Decimal, 16, Rate, 24, 12)
                            oData.AddParameter("@RegionID", SqlDbType.Int, u.OverrideBlank(taxDetail("taxRegionId"), 0))
                            oData.AddParameter("@Region", taxDetail("region"))
                            oData.AddParameter("@JurisTypeCode", taxDetail("jurisType"))
                            oData.AddParameter("@JurisType", taxDetail("jurisdictionType"))
                            oData.AddParameter("@JurisCode", taxDetail("jurisCode"))
                            oData.AddParameter("@JurisID", SqlDbType.BigInt, u.OverrideBlank(taxDetail("jurisdictionId"), 0))
                            oData.AddParameter("@JurisName", taxDetail("jurisName"))
                            oData.AddParameter("@RateRuleID", u.OverrideBlank(taxDetail("rateRuleId")))
                            ' Returns the sales tax record that matches these jurisdiction
                            ' details. A missing row or a blank SalesTaxKey deletes the invoice
                            ' with -705.
                            Dim salesTaxRow As DataRow = oData.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                            If Not salesTaxRow Is Nothing Then
                                If u.OverrideNull(salesTaxRow.Item("SalesTaxKey")) = "" Then

                                    oData.RemoveParameters()
                                    oData.AddParameter("@InvoiceKey", invoiceKey)
                                    oData.AddParameter("@RemoveActionLogRecord", 1)
                                    oData.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-705", "row")
                                    Return setResponse()
                                End If

                            Else
                                oData.RemoveParameters()
                                oData.AddParameter("@InvoiceKey", invoiceKey)
                                oData.AddParameter("@RemoveActionLogRecord", 1)
                                oData.ExecNonQuery("sptInvoiceDelete")
                                appendError("-705", "row")
                                Return setResponse()
                            End If

                            ' Reached only when both checks above passed.
                            salesTaxKey = salesTaxRow.Item("SalesTaxKey")


                            'add new record to invoicetaxavalara table 
                            oData.RemoveParameters()
                            oData.AddParameter("@InvoiceKey", invoiceKey)
                            oData.AddParameter("@InvoiceLineKey", InvoiceLineKey)
                            oData.AddParameter("@KeyFld", Key)
                            oData.AddParameter("@Entity", Ref1)
                            oData.AddParameter("@EntityKey", Ref2)
                            ' The code-level entity prefers the response's ref1 and ref2 and falls
                            ' back to the values parsed from itemCode.
                            oData.AddParameter("@CodeLevelEntity", u.OverrideBlank(responselineItem("ref1"), Ref1))
                            oData.AddParameter("@CodeLevelEntityKey", u.OverrideBlank(responselineItem("ref2"), Ref2))
                            oData.AddParameter("@AvalaraTaxCode", responselineItem("taxCode"))
                            oData.AddParameter("@TaxName", taxDetail("taxName"))
                            oData.AddParameter("@TaxableAmount", SqlDbType.Money, 16, taxDetail("taxableAmount"))
                            oData.AddParameter("@TaxRate", SqlDbType.Decimal, 16, Rate, 24, 12)
                            oData.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, taxDetail("tax"))
                            oData.AddParameter("@AvalaraTransactionID", avaTaxResponse.resp("id"))
                            oData.AddParameter("@RegionID", SqlDbType.Int, taxDetail("taxRegionId"))
                            oData.AddParameter("@Region", taxDetail("region"))
                            oData.AddParameter("@JurisTypeCode", taxDetail("jurisType"))
                            oData.AddParameter("@JurisType", taxDetail("jurisdictionType"))
                            oData.AddParameter("@JurisCode", taxDetail("jurisCode"))
                            oData.AddParameter("@JurisID", SqlDbType.BigInt, taxDetail("jurisdictionId"))
                            oData.AddParameter("@JurisName", taxDetail("jurisName"))
                            oData.AddParameter("@SalesTaxKey", salesTaxKey)
                            oData.AddParameter("@TotalAmount", SqlDbType.Money, 16, responselineItem("lineAmount"))
                            oData.AddIdentity("@oIdentity")
                            ' The new identity is read back because the InvoiceLineTax row
                            ' inserted next must reference this record.
                            oData.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
                            Dim invoiceTaxAvalaraKey As Integer = oData.GetIdentity("@oIdentity")


                            'Keep "TotalTaxes" amount on invoice line to update the invoiceline.salestaxamount field
                            Dim totalTaxLine As ASObject = totalTaxes.Item(InvoiceLineKey)

                            ' The sum accumulates across all details and response lines for the
                            ' invoice line. For example, tax amounts of 6.25 and 1.00 give 7.25.
                            totalTaxLine.Item("TotalTaxes") += taxDetail("tax")

                            'add new record to InvoiceLineTax table
                            oData.RemoveParameters()
                            oData.AddParameter("@InvoiceLineKey", InvoiceLineKey)
                            oData.AddParameter("@SalesTaxKey", salesTaxKey)
                            oData.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, taxDetail("tax"))
                            oData.AddParameter("@InvoiceTaxAvalaraKey", invoiceTaxAvalaraKey)
                            oData.AddIdentity("@oIdentity")
                            oData.ExecNonQuery("sptInvoiceLineTaxInsert")

                        Next
                    Next

                    'update all invoicelines with the SalesTaxAmount.
                    Dim entries As IDictionaryEnumerator = totalTaxes.GetEnumerator
                    ' Writes a total for every seeded line, including lines that received no tax
                    ' detail, which keep 0.
                    While entries.MoveNext()
                        Dim data As System.Collections.DictionaryEntry = entries.Current
                        Dim totLin As ASObject = CType(data.Value, ASObject)
                        Dim InvoiceLineKey As Integer = data.Key
                        'update invoice line total tax
                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceLineKey", InvoiceLineKey)
                        oData.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, totLin.Item("TotalTaxes"))
                        oData.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
                    End While

                    'update invoice tax amount
                    oData.RemoveParameters()
                    oData.AddParameter("@InvoiceKey", invoiceKey)
                    ' The invoice total is taken from AvaTax's totalTax, not from the per-line
                    ' sums.
                    oData.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, avaTaxResponse.resp("totalTax"))
                    oData.ExecNonQuery("sptInvoiceUpdateTaxAvalara")

                    ' Split-bill invoices run the split-bill tax update followed by
                    ' sptInvoiceSummary. All other invoices run sptInvoiceRecalcAmounts.
                    If splitBillInvoice Then
                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceKey", invoiceKey)
                        oData.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")

                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceKey", invoiceKey)
                        oData.ExecNonQuery("sptInvoiceSummary")


                    Else
                        oData.RemoveParameters()
                        oData.AddParameter("@InvoiceKey", invoiceKey)
                        oData.ExecNonQuery("sptInvoiceRecalcAmounts")
                    End If


                End If
            End If
            ' Reached both after a successful write and after an AvaTax error.
            Return response
        End If
    End Function
#End Region


#Region "HELPER CLASSES"
#End Region
End Class
End Namespace
