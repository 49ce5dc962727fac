' Computes sales tax for a fixed-fee invoice during mass billing and writes the results back to
' the invoice. It first checks that company and client addresses exist. It then tags each
' qualifying invoice line and every expense row with an entity, a tax code from
' sptAvalaraTaxCodeGetHierarchy and a composite key. The rows are sorted into manual, expense and
' labor lists held in data. A missing address, tax code or sales tax record stops the run through
' appendError and setResponse; the last two cases also call sptInvoiceDelete for the invoice
' first. When the Avalara transaction succeeds, each tax detail is stored and summed per invoice
' line, then line totals, the invoice total and the recalculated amounts are saved in that order.
Imports Aspose.Pdf

Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports nsoftware.IPWorksSSL
Imports ComponentSpace.SAML2.Configuration
Imports WJAPI.MicrosoftWord
Imports System.Data.SqlClient
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports ComponentSpace.SAML2
Imports System.Data.Common
Imports Aspose.Pdf.Text
Imports System.Data.SqlTypes
Imports Aspose.Pdf.LogicalStructure.Enums
Imports nsoftware.InEBank
Imports System.Runtime.InteropServices.ComTypes
Imports System.Drawing

Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Reads invoice lines from ds.Tables(1) and expense rows from ds.Tables(3). criteria must
    ''' supply OneLinePer, InvoiceType and OneInvoicePer. splitBillInvoice only decides which
    ''' recalculation runs at the end. Error paths return setResponse(); the success path and a
    ''' failed tax call both return response.
    ''' </summary>
    Private Function calculateTaxesAvalaraFixedFees(ByVal invoice As ASObject, ByVal glCompanyKey As Int32, ByVal criteria As ASObject, ByVal ds As DataSet, Optional ByVal splitBillInvoice As Boolean = False) As ASObject

        ' Maps each InvoiceLineKey to its line row, so tax from the Avalara details can be added
        ' to that row's TotalTaxes and written per line at the end.
        Dim hash As New Hashtable()
        Dim tmpData As ASObject
        Dim rs As DataRow

        Dim intKey As Integer
        Dim strEntity As String

        Dim keys As New ArrayList
        ' expenses collects item lines from Item/Service mode plus every row of Tables(3). labor
        ' collects service lines. manualLines collects entity-level and fixed-fee lines from the
        ' other modes.
        Dim expenses As New ArrayList
        Dim labor As New ArrayList
        Dim manualLines As New ArrayList

        Dim companyAddress As ASObject
        Dim clientAddress As ASObject

        ' Used by every cleanup and save call below; CInt throws if the header has no numeric
        ' InvoiceKey.
        Dim invoiceKey As Integer = CInt(invoice("InvoiceKey"))

        ' Set before the address checks, so data already holds the header when an early error
        ' return happens.
        data("invoiceHeader") = invoice

        ' Get the addresses
        companyAddress = f.GetCompanyAddress(glCompanyKey, Me.companyKey)
        ' A missing company address only appends -701 and returns; unlike the later failures, it
        ' does not call sptInvoiceDelete.
        If companyAddress Is Nothing OrElse companyAddress.Count() = 0 Then
            appendError("-701", "row")
            Return setResponse()
        End If
        ' The client address comes from the header's ClientKey, converted to Long.
        clientAddress = f.GetClientAddress(CLng(invoice("ClientKey")))
        If clientAddress Is Nothing OrElse clientAddress.Count() = 0 Then
            appendError("-702", "row")
            Return setResponse()
        End If
        ' Both addresses are placed in data before any line is processed.
        data("fromAddress") = companyAddress
        data("toAddress") = clientAddress
        ' Get Invoice level tax codes (for company assigned to project, work type to line level
        Dim invoiceHeader As Array = u.getArrayFromDataTable(ds.Tables(1))
        ' Tables(1) holds the invoice lines. The loops below change these same row objects in
        ' place, so data("invoiceLines") and hash see every field they add.
        data("invoiceLines") = invoiceHeader

        Dim tmpExpenses As Array = u.getArrayFromDataTable(ds.Tables(3))

        ' Every line row starts with TotalTaxes 0, whether it qualifies or not, so the final
        ' update writes 0 for lines that get no tax detail. A duplicate InvoiceLineKey keeps only
        ' the first row.
        For Each dr In invoiceHeader
            If Not hash.Contains(dr("InvoiceLineKey")) Then
                dr("TotalTaxes") = 0
                hash.Add(dr("InvoiceLineKey"), dr)
            End If
        Next
        'Add Invoice Level Rows
        If criteria("OneLinePer") = "OneLine" Then
            ' determine mass bill by work type key
            For Each dr In invoiceHeader
                ' The four OneLinePer blocks test one value, so at most one runs; an unknown value
                ' adds no invoice lines and only the Tables(3) rows are taxed. A line qualifies
                ' when LineType (blank counts as 1) is 2, BillFrom (blank counts as 1) is 1, and
                ' either LineLevel is above 0 or it is 0 with a positive TotalAmount. For example,
                ' LineType 2, blank LineLevel and TotalAmount 150 qualifies, but the same line
                ' with TotalAmount 0 does not.
                If (CType(u.OverrideBlank(dr("LineType"), 1, ""), Integer) = 2 And (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) > 0 Or
                    (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) = 0 And CType(u.OverrideBlank(dr("TotalAmount")), Double) > 0))) And CType(u.OverrideBlank(dr("BillFrom"), 1, ""), Integer) = 1 Then

                    ' For CampaignFF invoices the entity is the campaign when OneInvoicePer is 0,
                    ' using the header's CampaignKey if the row has none; otherwise it is the
                    ' client. Other invoice types use the project when OneInvoicePer is 0 and the
                    ' client otherwise.
                    If criteria("InvoiceType") = "CampaignFF" Then
                        If criteria("OneInvoicePer") = 0 Then
                            dr("EntityKey") = u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), "")
                            dr("EntityName") = dr("CampaignID")
                            dr("Entity") = "tCampaign"
                        Else
                            dr("EntityKey") = dr("ClientKey")
                            dr("EntityName") = dr("ClientID")
                            dr("Entity") = "tCompany"
                        End If
                    Else
                        If criteria("OneInvoicePer") = 0 Then
                            dr("EntityKey") = dr("ProjectKey")
                            dr("EntityName") = dr("ProjectNumber")
                            dr("Entity") = "tProject"
                        Else
                            dr("EntityKey") = dr("ClientKey")
                            dr("EntityName") = dr("ClientID")
                            dr("Entity") = "tCompany"
                        End If
                    End If
                    ' Get the AvalaraTaxCode
                    d.RemoveParameters()
                    ' The lookup takes client, project, task and the chosen entity. CampaignFF
                    ' invoices also send the campaign key, with the same fallback to the header.
                    d.AddParameter("@ClientKey", dr("ClientKey"))
                    If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                    d.AddParameter("@ProjectKey", dr("ProjectKey"))
                    d.AddParameter("@TaskKey", dr("TaskKey"))
                    d.AddParameter("@Entity", dr("Entity"))
                    d.AddParameter("@EntityKey", dr("EntityKey"))
                    rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    ' No row or a blank code calls sptInvoiceDelete for this invoice with
                    ' RemoveActionLogRecord 1, appends -706 and stops. Every later lookup in this
                    ' function handles a missing code the same way.
                    If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", invoiceKey)
                        d.AddParameter("@RemoveActionLogRecord", 1)
                        d.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706", "row")
                        Return setResponse()
                    Else
                        ' Ref1 and Ref2 record the level and key where the code was found. When
                        ' those are blank they fall back to the line's own entity and key, with 0
                        ' for a blank key.
                        dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                        dr("Ref2") = u.OverrideBlank(rs("LevelKey"), u.OverrideBlank(dr("EntityKey"), 0, ""), "")
                    End If
                    dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                    dr("Key") = dr("InvoiceLineKey") & "|" & u.OverrideBlank(dr("InvoiceOrder"))
                    dr("AmountBilled") = dr("TotalAmount")
                    dr("Type") = dr("Entity")
                    dr("ItemID") = dr("EntityKey")
                    dr("ItemName") = dr("EntityName")
                    If Not keys.Contains(dr("InvoiceLineKey")) Then
                        keys.Add(dr("InvoiceLineKey"))
                    End If
                    ' A tax address is set only for rows with a positive ProjectKey; other rows
                    ' get none here.
                    If u.OverrideBlank(dr("ProjectKey"), 0, "") > 0 Then
                        dr("TaxAddress") = f.GetProjectAddress(dr("ProjectKey"))
                    End If
                    manualLines.Add(dr)
                End If
            Next
        End If
        If criteria("OneLinePer") = "BillingItem" Then
            ' determine mass bill by work type key
            For Each dr In invoiceHeader
                If (CType(u.OverrideBlank(dr("LineType"), 1, ""), Integer) = 2 And (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) > 0 Or
                   (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) = 0 And CType(u.OverrideBlank(dr("TotalAmount")), Double) > 0))) And CType(u.OverrideBlank(dr("BillFrom"), 1, ""), Integer) = 1 Then
                    ' BillingItem mode tags each qualifying line as entity BI, keyed by its work
                    ' type. Unlike OneLine mode, the lookup takes the client from the header, not
                    ' the row.
                    dr("Entity") = "BI"
                    dr("EntityKey") = dr("WorkTypeKey")

                    ' Get the AvalaraTaxCode
                    d.RemoveParameters()
                    d.AddParameter("@ClientKey", invoice("ClientKey"))
                    If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                    d.AddParameter("@ProjectKey", dr("ProjectKey"))
                    d.AddParameter("@TaskKey", dr("TaskKey"))
                    d.AddParameter("@Entity", dr("Entity"))
                    d.AddParameter("@EntityKey", dr("EntityKey"))
                    rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", invoiceKey)
                        d.AddParameter("@RemoveActionLogRecord", 1)
                        d.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706", "row")
                        Return setResponse()
                    Else
                        dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                        dr("Ref2") = u.OverrideBlank(rs("LevelKey"), dr("EntityKey"))
                    End If
                    dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                    dr("Key") = dr("InvoiceLineKey") & "|" & u.OverrideBlank(dr("WorkTypeKey"), dr("InvoiceOrder"))
                    dr("AmountBilled") = dr("TotalAmount")
                    dr("Type") = "BI"
                    dr("ItemID") = dr("WorkTypeKey")
                    dr("ItemName") = dr("LineSubject")
                    If Not keys.Contains(dr("InvoiceLineKey")) Then
                        keys.Add(dr("InvoiceLineKey"))
                    End If
                    ' The test looks at the header's ProjectKey, but the address is fetched for
                    ' the row's ProjectKey.
                    If u.OverrideBlank(invoice("ProjectKey"), 0, "") > 0 Then
                        dr("TaxAddress") = f.GetProjectAddress(dr("ProjectKey"))
                    End If
                    manualLines.Add(dr)
                End If
            Next
        End If
        If criteria("OneLinePer") = "Task" Then
            ' determine mass bill by work type key
            For Each dr In invoiceHeader
                If (CType(u.OverrideBlank(dr("LineType"), 1, ""), Integer) = 2 And (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) > 0 Or
                    (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) = 0 And CType(u.OverrideBlank(dr("TotalAmount")), Double) > 0))) And CType(u.OverrideBlank(dr("BillFrom"), 1, ""), Integer) = 1 Then
                    ' Task mode keys each qualifying line by its TaskKey, and the lookup is sent
                    ' the literal entity tTask.
                    dr("Entity") = "tTask"
                    dr("EntityKey") = dr("TaskKey")

                    ' Get the AvalaraTaxCode
                    d.RemoveParameters()
                    d.AddParameter("@ClientKey", invoice("ClientKey"))
                    If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                    d.AddParameter("@ProjectKey", dr("ProjectKey"))
                    d.AddParameter("@TaskKey", dr("TaskKey"))
                    d.AddParameter("@Entity", "tTask")
                    d.AddParameter("@EntityKey", dr("TaskKey"))
                    rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", invoiceKey)
                        d.AddParameter("@RemoveActionLogRecord", 1)
                        d.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706", "row")
                        Return setResponse()
                    Else
                        dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                        dr("Ref2") = u.OverrideBlank(rs("LevelKey"), dr("EntityKey"))
                    End If
                    dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                    dr("Key") = dr("InvoiceLineKey") & "|" & u.OverrideBlank(dr("EntityKey"), dr("InvoiceOrder"))
                    dr("AmountBilled") = dr("TotalAmount")
                    dr("Type") = "tTask"
                    dr("ItemID") = dr("TaskKey")
                    dr("ItemName") = dr("LineSubject")
                    If Not keys.Contains(dr("InvoiceLineKey")) Then
                        keys.Add(dr("InvoiceLineKey"))
                    End If
                    ' As in BillingItem mode, the header's ProjectKey decides whether the row's
                    ' project address is fetched.
                    If u.OverrideBlank(invoice("ProjectKey"), 0, "") > 0 Then
                        dr("TaxAddress") = f.GetProjectAddress(dr("ProjectKey"))
                    End If
                    manualLines.Add(dr)
                End If
            Next
        End If
        If criteria("OneLinePer") = "Item/Service" Then
            ' determine mass bill by work type key
            For Each dr In invoiceHeader
                ' Item/Service mode splits qualifying rows three ways: level-0 positive amounts
                ' become fixed fees, tItem rows go to expenses, and tService rows go to labor. A
                ' qualifying row with any other Entity gets no tax code and joins no list.
                If (CType(u.OverrideBlank(dr("LineType"), 1, ""), Integer) = 2 And (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) > 0 Or
                    (CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) = 0 And CType(u.OverrideBlank(dr("TotalAmount")), Double) > 0))) And CType(u.OverrideBlank(dr("BillFrom"), 1, ""), Integer) = 1 Then
                    ' Just mark the invoice line key as processed
                    ' At the end require a complete mapping of invoice line keys
                    If CType(u.OverrideBlank(dr("LineLevel"), 0, ""), Integer) = 0 And CType(u.OverrideBlank(dr("TotalAmount")), Double) > 0 Then
                        ' This is a fixed fee entry and we will credit to the MN.GL account
                        dr("Entity") = "MN"
                        dr("EntityKey") = 1

                        ' Get the AvalaraTaxCode
                        d.RemoveParameters()
                        d.AddParameter("@ClientKey", invoice("ClientKey"))
                        If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                        d.AddParameter("@ProjectKey", u.OverrideBlank(dr("ProjectKey")))
                        d.AddParameter("@TaskKey", dr("TaskKey"))
                        d.AddParameter("@Entity", "MN")
                        d.AddParameter("@EntityKey", dr("EntityKey"))
                        rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@RemoveActionLogRecord", 1)
                            d.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706", "row")
                            Return setResponse()
                        Else
                            dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                            dr("Ref2") = u.OverrideBlank(rs("LevelKey"), dr("EntityKey"))
                        End If
                        dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                        dr("Key") = dr("InvoiceLineKey") & "|" & u.OverrideBlank(dr("EntityKey"), dr("InvoiceOrder"))
                        dr("AmountBilled") = dr("TotalAmount")
                        dr("Type") = "MN"
                        dr("ItemID") = dr("EntityKey")
                        dr("ItemName") = dr("LineSubject")
                        If Not keys.Contains(dr("InvoiceLineKey")) Then
                            keys.Add(dr("InvoiceLineKey"))
                        End If
                        ' Falls back to the header's ProjectKey when the row has none before
                        ' deciding whether to fetch a tax address.
                        If u.OverrideBlank(dr("ProjectKey"), u.OverrideBlank(invoice("ProjectKey"), 0, ""), "") > 0 Then
                            dr("TaxAddress") = f.GetProjectAddress(u.OverrideBlank(dr("ProjectKey")))
                        End If
                        manualLines.Add(dr)
                    ElseIf u.OverrideBlank(dr("Entity")) = "tItem" Then
                        d.RemoveParameters()
                        d.AddParameter("@ClientKey", invoice("ClientKey"))
                        If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                        d.AddParameter("@ProjectKey", u.OverrideBlank(dr("ProjectKey")))
                        d.AddParameter("@TaskKey", dr("TaskKey"))
                        d.AddParameter("@Entity", dr("Entity"))
                        d.AddParameter("@EntityKey", u.OverrideBlank(dr("EntityKey"), 0, ""))
                        rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@RemoveActionLogRecord", 1)
                            d.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706", "row")
                            Return setResponse()
                        Else
                            dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                            dr("Ref2") = u.OverrideBlank(rs("LevelKey"), u.OverrideBlank(dr("EntityKey"), 0, ""), "")
                        End If
                        dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                        ' No InvoiceOrder fallback here: the key is always the line key joined to
                        ' the raw EntityKey.
                        dr("Key") = dr("InvoiceLineKey") & "|" & dr("EntityKey")
                        dr("AmountBilled") = dr("TotalAmount")
                        dr("Type") = dr("Entity")
                        dr("BilledItem") = u.OverrideBlank(dr("EntityKey"), 0, "")
                        dr("BilledItemID") = u.OverrideBlank(dr("EntityKey"), 0, "")
                        dr("BilledItemName") = dr("LineSubject")
                        If Not keys.Contains(dr("InvoiceLineKey")) Then
                            keys.Add(dr("InvoiceLineKey"))
                        End If
                        If u.OverrideBlank(dr("ProjectKey"), u.OverrideBlank(invoice("ProjectKey"), 0, ""), "") > 0 Then
                            dr("TaxAddress") = f.GetProjectAddress(u.OverrideBlank(dr("ProjectKey")))
                        End If
                        expenses.Add(dr)
                    ElseIf dr("Entity") = "tService" Then
                        d.RemoveParameters()
                        d.AddParameter("@ClientKey", invoice("ClientKey"))
                        If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                        d.AddParameter("@ProjectKey", u.OverrideBlank(dr("ProjectKey")))
                        d.AddParameter("@TaskKey", dr("TaskKey"))
                        d.AddParameter("@Entity", dr("Entity"))
                        d.AddParameter("@EntityKey", u.OverrideBlank(dr("EntityKey"), 0, ""))
                        rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@RemoveActionLogRecord", 1)
                            d.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706", "row")
                            Return setResponse()
                        Else
                            dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                            dr("Ref2") = u.OverrideBlank(rs("LevelKey"), u.OverrideBlank(dr("EntityKey"), 0, ""), "")
                        End If
                        dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                        dr("Key") = dr("InvoiceLineKey") & "|" & dr("EntityKey").ToString().ToUpper()
                        dr("BilledHours") = dr("Quantity")
                        dr("BilledAmount") = dr("TotalAmount")
                        dr("BilledService") = u.OverrideBlank(dr("EntityKey"), 0, "")
                        dr("BilledServiceCode") = u.OverrideBlank(dr("EntityKey"), 0, "")
                        dr("BilledServiceDescription") = dr("LineSubject")
                        If Not keys.Contains(dr("InvoiceLineKey")) Then
                            keys.Add(dr("InvoiceLineKey"))
                        End If

                        If u.OverrideBlank(dr("ProjectKey"), u.OverrideBlank(invoice("ProjectKey"), 0, ""), "") > 0 Then
                            dr("TaxAddress") = f.GetProjectAddress(u.OverrideBlank(dr("ProjectKey")))
                        End If
                        labor.Add(dr)
                    End If
                End If
            Next
        End If
        'Add Expense Rows
        If tmpExpenses.Length > 0 Then
            ' Expense rows are not filtered; each one gets a tax code, using its Type as the
            ' entity and BilledItem as the key, and is added to expenses.
            For Each dr In tmpExpenses
                dr("Entity") = dr("Type")
                dr("EntityKey") = dr("BilledItem")

                ' Get the AvalaraTaxCode
                d.RemoveParameters()
                d.AddParameter("@ClientKey", dr("ClientKey"))
                If criteria("InvoiceType") = "CampaignFF" Then d.AddParameter("@CampaignKey", u.OverrideBlank(dr("CampaignKey"), invoice("CampaignKey"), ""))
                d.AddParameter("@ProjectKey", dr("ProjectKey"))
                d.AddParameter("@TaskKey", dr("TaskKey"))
                d.AddParameter("@Entity", dr("Type"))
                d.AddParameter("@EntityKey", dr("BilledItem"))
                rs = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                If (rs Is Nothing) OrElse u.OverrideNull(rs("AvalaraTaxCode")) = "" Then
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.AddParameter("@RemoveActionLogRecord", 1)
                    d.ExecNonQuery("sptInvoiceDelete")
                    appendError("-706", "row")
                    Return setResponse()
                Else
                    dr("Ref1") = u.OverrideBlank(rs("Level"), dr("Entity"))
                    dr("Ref2") = u.OverrideBlank(rs("LevelKey"), dr("EntityKey"))
                End If
                dr("AvalaraTaxCode") = rs("AvalaraTaxCode")

                ' Expense keys join the line key with the row's KeyFld column instead of an entity
                ' key.
                dr("Key") = dr("InvoiceLineKey") & "|" & dr("KeyFld")
                If u.OverrideBlank(dr("ProjectKey"), 0, "") > 0 Then
                    dr("TaxAddress") = f.GetProjectAddress(dr("ProjectKey"))
                End If
                expenses.Add(dr)
            Next
        End If

        ' All three lists are stored in data before the tax transaction is created.
        data("expenses") = expenses.ToArray()
        data("labor") = labor.ToArray()
        data("manualLines") = manualLines.ToArray()
        ' Make the Avalara call
        Dim ava As New AvalaraAvaTax(companyKey, userKey, glCompanyKey)
        Dim veryTemp As New AvaTaxResponse(Nothing)
        ' The transaction is created for entity tInvoice from response, and its result replaces
        ' the placeholder made just above.
        veryTemp = ava.createSalesTaxTransactionDORLEMEX(response, "tInvoice", 0)

        d.RemoveParameters()
        ' Runs before the result is checked, so earlier Avalara tax rows for the invoice are
        ' cleared even when the call fails. In that case nothing is saved again and response is
        ' returned with no error appended here.
        d.AddParameter("@InvoiceKey", invoiceKey)
        d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

        ' Success needs both a blank errorMessage and hasError False.
        If u.OverrideBlank(veryTemp.errorMessage) = "" And
            veryTemp.hasError = False Then
            ' Looks good
            ' Save details accordingly to sptInvoiceTaxAvalaraInsert
            Dim line As Object
            Dim detail As Object
            Dim rate As Decimal
            Dim tmpKey As Array
            Dim tmpNumber As Array
            Dim itemCode As String
            Dim lineNumber As Int32

            ' Each returned line may carry several detail entries, and each detail is saved as its
            ' own tax record and line link.
            For Each line In veryTemp.resp.Item("lines")
                For Each detail In line("details")
                    'Split item code
                    rate = detail("rate") * 100
                    ' The detail rate is multiplied by 100, so 0.0625 is stored as 6.25. The item
                    ' code is split on "|": "tTask|42" gives entity tTask and key 42. A code with
                    ' no "|" or a non-numeric second part throws.
                    tmpKey = line("itemCode").Split("|")
                    itemCode = tmpKey(0)
                    intKey = CInt(tmpKey(1))
                    ' The line number is split the same way: "1001|7" gives InvoiceLineKey 1001
                    ' and KeyFld "7".
                    tmpNumber = line("lineNumber").Split("|")
                    ' To get the correct line number, this needs to repeat the val
                    ' Kind of a pain but at least we can ensure the right thing is happening.
                    lineNumber = CInt(tmpNumber(0))
                    strEntity = CStr(tmpNumber(1))
                    d.RemoveParameters()
                    ' Returns the SalesTaxKey for this tax and jurisdiction. Blank region and
                    ' jurisdiction ids are sent as 0 here, while the insert below passes them as
                    ' received.
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@AvalaraTaxCode", line("taxCode"))
                    d.AddParameter("@TaxName", detail("taxName"))
                    d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, rate, 24, 12)
                    d.AddParameter("@RegionID", SqlDbType.Int, u.OverrideBlank(detail("taxRegionId"), 0, ""))
                    d.AddParameter("@Region", detail("region"))
                    d.AddParameter("@JurisTypeCode", detail("jurisType"))
                    d.AddParameter("@JurisType", detail("jurisdictionType"))
                    d.AddParameter("@JurisCode", detail("jurisCode"))
                    d.AddParameter("@JurisID", SqlDbType.BigInt, u.OverrideBlank(detail("jurisdictionId"), 0, ""))
                    d.AddParameter("@JurisName", detail("jurisName"))
                    d.AddParameter("@RateRuleID", u.OverrideBlank(detail("rateRuleId")))
                    rs = d.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                    ' No row or a blank SalesTaxKey calls sptInvoiceDelete, appends -705 and
                    ' stops. Records inserted for earlier details in this loop were already
                    ' written by then.
                    If rs IsNot Nothing Then
                        If u.OverrideNull(rs("SalesTaxKey")) = "" Then
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@RemoveActionLogRecord", 1)
                            d.ExecNonQuery("sptInvoiceDelete")
                            appendError("-705", "row")
                            Return setResponse()
                        End If
                    Else
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", invoiceKey)
                        d.AddParameter("@RemoveActionLogRecord", 1)
                        d.ExecNonQuery("sptInvoiceDelete")
                        appendError("-705", "row")
                        Return setResponse()
                    End If
                    ' The same SalesTaxKey is used by both the detail insert and the line link
                    ' below.
                    Dim salesTaxKey As Integer = rs("SalesTaxKey")
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.AddParameter("@InvoiceLineKey", lineNumber)
                    d.AddParameter("@KeyFld", strEntity)
                    d.AddParameter("@Entity", itemCode)
                    d.AddParameter("@EntityKey", intKey)
                    ' The code level comes from the returned ref1 and ref2, falling back to the
                    ' entity and key parsed from the item code.
                    d.AddParameter("@CodeLevelEntity", u.OverrideBlank(line("ref1"), itemCode))
                    d.AddParameter("@CodeLevelEntityKey", u.OverrideBlank(line("ref2"), intKey, ""))
                    d.AddParameter("@AvalaraTaxCode", line("taxCode"))
                    d.AddParameter("@TaxName", detail("taxName"))
                    d.AddParameter("@TaxableAmount", SqlDbType.Money, 16, detail("taxableAmount"))
                    d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, rate, 24, 12)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, detail("tax"))
                    d.AddParameter("@AvalaraTransactionID", veryTemp.resp.Item("id"))
                    d.AddParameter("@RegionID", SqlDbType.Int, detail("taxRegionId"))
                    d.AddParameter("@Region", detail("region"))
                    d.AddParameter("@JurisTypeCode", detail("jurisType"))
                    d.AddParameter("@JurisType", detail("jurisdictionType"))
                    d.AddParameter("@JurisCode", detail("jurisCode"))
                    d.AddParameter("@JurisID", SqlDbType.BigInt, detail("jurisdictionId"))
                    d.AddParameter("@JurisName", detail("jurisName"))
                    d.AddParameter("@SalesTaxKey", salesTaxKey)
                    d.AddParameter("@TotalAmount", SqlDbType.Money, 16, line("lineAmount"))
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptInvoiceTaxAvalaraInsert")

                    ' The new detail record's identity is read right after the insert so the line
                    ' link can point to it.
                    Dim intAvalaraKey As Int32 = CInt(d.GetIdentity("@oIdentity"))
                    ' Capture invoice line totals

                    tmpData = hash(lineNumber)
                    tmpData("TotalTaxes") = tmpData("TotalTaxes") + detail("tax")

                    ' Save the link - sptInvoiceLineTaxInsert - done in a loop
                    d.RemoveParameters()
                    ' Links the invoice line to the sales tax and to the detail record just
                    ' inserted, carrying that detail's tax amount.
                    d.AddParameter("@InvoiceLineKey", lineNumber)
                    d.AddParameter("@SalesTaxKey", salesTaxKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, detail("tax"))
                    d.AddParameter("@InvoiceTaxAvalaraKey", intAvalaraKey)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptInvoiceLineTaxInsert")
                Next ' End of line detail Avalara record
            Next

            'Save invoice line tax amount,sptInvoiceLineUpdateTaxAvalara
            Dim ide As IDictionaryEnumerator = hash.GetEnumerator()
            ' Writes TotalTaxes for every hashed line, including 0 for untaxed ones. Hashtable
            ' order is not fixed, but each write affects only its own line.
            While ide.MoveNext()
                Dim de As DictionaryEntry = ide.Current
                Dim hash2 As ASObject = de.Value
                ' The key converts to Integer here, the type used for lookups above.
                Dim myLine As Integer = de.Key
                ' Just handle the invoice level totals
                d.RemoveParameters()
                d.AddParameter("@InvoiceLineKey", myLine)
                d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, hash2("TotalTaxes"))
                d.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
            End While

            'Save totaltax on tinvoice
            d.RemoveParameters()
            ' The invoice total comes from the response's totalTax, not from adding up the
            ' per-line totals.
            d.AddParameter("@InvoiceKey", invoiceKey)
            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, veryTemp.resp.Item("totalTax"))
            d.ExecNonQuery("sptInvoiceUpdateTaxAvalara")

            ' Split-bill invoices run sptInvoiceTaxUpdateAvalaraSplitBill and then
            ' sptInvoiceSummary in that order; other invoices run sptInvoiceRecalcAmounts.
            If splitBillInvoice Then
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                d.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                d.ExecNonQuery("sptInvoiceSummary")
            Else
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                d.ExecNonQuery("sptInvoiceRecalcAmounts")
            End If
        End If
        ' Reached on success and when the tax call fails; every other failure has already returned
        ' setResponse().
        Return response
    End Function


End Class
End Namespace
