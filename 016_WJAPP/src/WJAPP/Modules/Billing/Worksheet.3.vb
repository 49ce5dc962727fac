' Builds the invoice and tax part of a billing worksheet response, and recalculates sales tax
' through the Avalara service. setInvoiceData and setOtherWorksheetData sum totals from
' stored-procedure results into the response. setInvoice loads the invoice header and lines, and
' when Avalara is enabled it overwrites the header's tax fields. The tax comes either from
' getAvalaraTaxes, which builds lines from fixed fees, retainers and transactions using addresses
' from getAvalaraAddresses, or from a stored temporary tax record read by getAvalaraTempTaxes. The
' methods share the data-access object d, the field dt and the response data, so each query clears
' d's parameters first.
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework
Imports System.Math
Imports GALTEVIO.API
Imports GALTEVIO.System
Imports GALTEVIO.Bus
Imports GALTEVIO.API.Utility
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank
Imports Aspose.Pdf
Imports Aspose.Pdf.Text

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Lists the project's invoices and totals them into TotalInvoices. For a worksheet without a
    ''' parent it also builds the invoice header and lines through setInvoice. The campaign filter
    ''' is sent only when campaignKey is positive, and with no rows the grid is still added with a
    ''' total of 0.
    ''' </summary>
    Private Sub setInvoiceData(billingKey As Int64, projectKey As Int64, hasParent As Boolean, campaignKey As Int64)
        Dim amount As Double = 0, dr As DataRow
        ' Clears parameters left on the shared d by an earlier query so only this call's
        ' parameters are sent.
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@BillingKey", billingKey)
        If campaignKey > 0 Then d.AddParameter("@CampaignKey", campaignKey)
        dt = d.ExecuteDataTable("sptInvoiceGetProject") 'This shows the invoices grid for this project.
        If d.Populated Then
            For Each dr In dt.Rows
                ' Blank amounts count as 0, e.g. rows of 120.50, blank and 79.50 give a
                ' TotalInvoices of 200.
                amount += u.OverrideBlank(dr.Item("TotalAmount"), 0, "", 2)
            Next dr
        End If
        addTable(dt, "invoices")  'Defined before tasks/projects, so we can overwrite the invoices with a specific invoice.
        data.Add("TotalInvoices", amount)
        If Not hasParent Then      'Do not set the main invoice data if in a parent worksheet.
            setInvoice(billingKey)
        End If
    End Sub

    ''' <summary>
    ''' Lists the worksheets linked to a parent worksheet and totals their WorksheetTotal values
    ''' into OtherWorksheetsTotal, counting blanks as 0. An empty result still adds the empty table
    ''' and a total of 0.
    ''' </summary>
    Private Sub setOtherWorksheetData(billingKey As Int64)
        Dim amount As Double = 0, dr As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@BillingKey", billingKey)
        dt = d.ExecuteDataTable("sptBillingGetOther") 'This shows the linked  worksheets in the parent worksheet.
        If d.Populated Then
            For Each dr In dt.Rows
                amount += u.OverrideBlank(dr.Item("WorksheetTotal"), 0, "", 2)
            Next dr
        End If
        addTable(dt, "otherWorksheets")
        data.Add("OtherWorksheetsTotal", amount)
    End Sub

    ''' <summary>
    ''' Adds invoiceHeader (the summary row) and invoiceLines to the response. When Avalara is
    ''' enabled and there are lines, the header's tax and total columns are replaced first. The tax
    ''' is zero for advance bills, read from a stored temporary record, or computed per billing key
    ''' in al.
    ''' </summary>
    Private Sub setInvoice(BillingKey As Long)

        Dim dr As DataRow

        Dim ds As DataSet, dtInvoice As DataTable, dtLines As DataTable
        ' al collects the billing keys whose taxes are summed, filled below according to
        ' BillingMethod.
        Dim al As New ArrayList
        Dim avalaraTaxAmount As Double = 0
        Dim avalaraEnabled As Long = 0
        Dim avalaraDisableAutoCalculate As Boolean = False
        Dim tmpAvalara As New ASObject
        Dim fromAddress As ASObject
        Dim toAddress As ASObject

        ' A missing preference reads as 0, which leaves Avalara off; the auto-calculate switch is
        ' read only when Avalara is on.
        avalaraEnabled = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
        If avalaraEnabled Then
            avalaraDisableAutoCalculate = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@BillingKey", BillingKey)
        ' This row supplies BillingMethod and AdvanceBill for the branches below.
        dr = d.ExecuteDataRow("sptBillingGet")   'get the billing for the client's Terms

        'This returns one line with the total and taxes and a second table with each detail line.
        d.RemoveParameters(False)
        d.AddParameter("@ParamBillingKey", BillingKey)
        ds = d.ExecuteDataset("spBillingGetInvoiceTempLines")
        ' Table 0 holds the header, and only its first row is changed below.
        dtInvoice = ds.Tables(0)
        dtLines = ds.Tables(1)

        If dr.Item("BillingMethod") = 0 Then 'If no method provided, get all the billing attached to the projects to combine into one invoice.
            d.RemoveParameters(False)
            d.AddParameter("@BillingKey", BillingKey)
            dt = d.ExecuteDataTable("sptBillingGetList")
            ' With method 0 every key returned by sptBillingGetList is taxed and summed; blank
            ' keys become 0 and are still added.
            For Each drList As DataRow In dt.Rows
                al.Add(u.OverrideBlank(drList.Item("BillingKey"), 0, ""))
            Next
        Else
            al.Add(BillingKey) 'Add the main billing to this worksheet
        End If

        ' Both operands are evaluated, since VB And does not short-circuit. With no detail lines
        ' the header keeps the amounts the procedure returned.
        If avalaraEnabled And dtLines.Rows.Count > 0 Then
            ' An advance bill carries no sales tax here: all three tax columns become 0 and the
            ' total equals the non-tax amount, with no Avalara call.
            If u.OverrideBlank(dr.Item("AdvanceBill"), 0, "") = 1 Then

                dtInvoice.Rows(0).Item("SalesTaxAmount") = 0.0
                dtInvoice.Rows(0).Item("SalesTax1Amount") = 0.0
                dtInvoice.Rows(0).Item("SalesTax2Amount") = 0.0
                dtInvoice.Rows(0).Item("InvoiceTotalAmount") = dtInvoice.Rows(0).Item("TotalNonTaxAmount")
            Else
                ' Auto-calculate on: each billing in al is sent to Avalara and the returned
                ' totalTax values are summed, e.g. 4.10 and 2.15 give 6.25.
                If Not avalaraDisableAutoCalculate Then
                    Dim billingKeyX As Integer
                    Dim taxResponse As AvaTaxResponse
                    For Each billingKeyX In al

                        ' The billing's transaction detail becomes the labor and expense lines
                        ' sent to Avalara.
                        dt = getTransactionDetailData(billingKeyX, GALTEVIO.Framework.GLTran_EntityType.Billing, "Task", 0, "TypeName", "TransactionDate")

                        tmpAvalara = getAvalaraAddresses(billingKeyX)
                        fromAddress = tmpAvalara("FromAddress")
                        toAddress = tmpAvalara("ToAddress")

                        ' Called without forceRecalculate, which is enough here because
                        ' getAvalaraTaxes calculates whenever auto-calculate is on.
                        taxResponse = getAvalaraTaxes(billingKeyX, fromAddress, toAddress, dt)
                        avalaraTaxAmount += u.OverrideBlank(taxResponse.resp("totalTax"), 0, "", 2)

                    Next
                Else
                    ' The user has selected to not force a recalculate of taxes, but one exists, so get it.
                    tmpAvalara = getAvalaraTempTaxes(GLTran_EntityType.Billing, BillingKey)
                    ' An empty ASObject means no stored record. A stored amount is used as-is
                    ' without contacting Avalara, and its calculation time goes into the response.
                    If tmpAvalara.Count > 0 Then
                        avalaraTaxAmount = tmpAvalara("TaxAmount")
                        data.Add("LastCalculatedDate", tmpAvalara("LastCalculatedDate"))
                    Else
                        ' There is no Avalara temp tax record for this project task entity process, so create one.

                        Dim i As Integer
                        Dim taxResponse As AvaTaxResponse
                        ' First load with auto-calculate off: taxes are computed with
                        ' forceRecalculate True, which makes getAvalaraTaxes calculate and reset
                        ' the billing's AvalaraDirty flag to 0.
                        For Each i In al

                            dt = getTransactionDetailData(i, GALTEVIO.Framework.GLTran_EntityType.Billing, "Task", 0, "TypeName", "TransactionDate")

                            tmpAvalara = getAvalaraAddresses(i)
                            fromAddress = tmpAvalara("FromAddress")
                            toAddress = tmpAvalara("ToAddress")

                            taxResponse = getAvalaraTaxes(i, fromAddress, toAddress, dt, True)
                            avalaraTaxAmount += u.OverrideBlank(taxResponse.resp("totalTax"), 0, "", 2)

                        Next

                        d.RemoveParameters(False)
                        d.AddParameter("@Entity", 1)
                        d.AddParameter("@EntityKey", BillingKey)
                        d.AddParameter("@TaxAmount", avalaraTaxAmount)
                        d.AddParameter("@CalculatedBy", userKey)
                        ' Stores the summed tax so later loads take the stored-record branch
                        ' instead of recalculating.
                        d.ExecNonQuery("sptAvalaraTempTaxInsert")

                        ' Reading the record back replaces the summed value with the stored amount
                        ' and supplies LastCalculatedDate already converted to local time.
                        tmpAvalara = getAvalaraTempTaxes(GLTran_EntityType.Billing, BillingKey)
                        If tmpAvalara.Count > 0 Then
                            avalaraTaxAmount = tmpAvalara("TaxAmount")
                            data.Add("LastCalculatedDate", tmpAvalara("LastCalculatedDate"))
                        End If
                    End If
                End If

                ' The Avalara total goes into both SalesTaxAmount and SalesTax1Amount, and
                ' SalesTax2Amount is zeroed. For example, TotalNonTaxAmount 100 with tax 8.25
                ' gives InvoiceTotalAmount 108.25.
                dtInvoice.Rows(0).Item("SalesTaxAmount") = avalaraTaxAmount 'Manually change the tax values after they are set.
                dtInvoice.Rows(0).Item("SalesTax1Amount") = avalaraTaxAmount 'Manually change the tax values after they are set.
                dtInvoice.Rows(0).Item("SalesTax2Amount") = 0.0 'Manually change the tax values after they are set.
                dtInvoice.Rows(0).Item("InvoiceTotalAmount") = dtInvoice.Rows(0).Item("TotalNonTaxAmount") + avalaraTaxAmount 'Manually change the tax values after they are set.
            End If
        End If

        ' Header and lines are added whether or not the Avalara branch changed them.
        addTable(dtInvoice, "invoiceHeader")
        addTable(dtLines, "invoiceLines")
    End Sub


    ''' <summary>
    ''' Reads the stored temporary tax record for an entity. When none exists the returned ASObject
    ''' is empty, which callers detect through Count.
    ''' </summary>
    Private Function getAvalaraTempTaxes(entity As Int64, entityKey As Int64) As ASObject
        Dim drAvalara As DataRow
        Dim asoAvalara As New ASObject

        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        drAvalara = d.ExecuteDataRow("sptAvalaraTempTaxGet")

        If Not drAvalara Is Nothing Then
            ' LastCalculatedDate is shifted to the user's time zone before the row is copied into
            ' the ASObject.
            u.RowToLocalTime(drAvalara, "LastCalculatedDate", timeZoneIndex)
            asoAvalara = u.getASObjectFromDataRow(drAvalara)
        End If

        Return asoAvalara
    End Function

    ''' <summary>
    ''' Remote entry point that recalculates Avalara tax for one billing and saves it as a temporary
    ''' tax record that setInvoice can read when auto-calculate is off. Only the requested billing
    ''' is taxed, not the other billings that setInvoice combines for method 0.
    ''' </summary>
    Public Function reCalculateTaxesAvalara(request As ASObject) As ASObject
        ' If request setup fails, the current response is returned without further work.
        If Not initRequest(request) Then Return response

        ' Get parameters
        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0, "")

        ' A missing billingKey reads as 0 and still goes through the access check.
        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        Dim avalaraTaxAmount As Double = 0.0
        Dim fromAddress As ASObject
        Dim toAddress As ASObject
        Dim tmpAvalara As New ASObject
        Dim taxResponse As AvaTaxResponse

        dt = getTransactionDetailData(billingKey, GALTEVIO.Framework.GLTran_EntityType.Billing, "Task", 0, "TypeName", "TransactionDate")

        tmpAvalara = getAvalaraAddresses(billingKey)
        fromAddress = tmpAvalara("FromAddress")
        toAddress = tmpAvalara("ToAddress")

        ' forceRecalculate True makes getAvalaraTaxes calculate even with auto-calculate off, and
        ' resets the billing's AvalaraDirty flag to 0.
        taxResponse = getAvalaraTaxes(billingKey, fromAddress, toAddress, dt, True)
        ' A blank totalTax is stored as 0.
        avalaraTaxAmount = u.OverrideBlank(taxResponse.resp("totalTax"), 0, "", 2)

        d.RemoveParameters(False)
        d.AddParameter("@Entity", 1)
        d.AddParameter("@EntityKey", billingKey)
        d.AddParameter("@TaxAmount", avalaraTaxAmount)
        d.AddParameter("@CalculatedBy", userKey)
        d.ExecNonQuery("sptAvalaraTempTaxInsert")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns an ASObject with FromAddress, the address of the billing's GL company within the
    ''' current company, and ToAddress, the billing client's address. Blank keys in the billing row
    ''' are passed as 0.
    ''' </summary>
    Private Function getAvalaraAddresses(BillingKey As Int64) As ASObject
        Dim addresses As New ASObject
        Dim fromAddress As ASObject
        Dim toAddress As ASObject

        d.RemoveParameters(False)
        d.AddParameter("@BillingKey", BillingKey)

        Dim drBilling As DataRow = d.ExecuteDataRow("sptBillingGet")
        Dim GLCompanyKey As Int64 = u.OverrideBlank(drBilling("GLCompanyKey"), 0, "")
        Dim clientKey As Int64 = u.OverrideBlank(drBilling("ClientKey"), 0, "")

        fromAddress = f.GetCompanyAddress(GLCompanyKey, companyKey)
        toAddress = f.GetClientAddress(clientKey)

        addresses.Add("FromAddress", fromAddress)
        addresses.Add("ToAddress", toAddress)
        Return addresses

    End Function

    ''' <summary>
    ''' Builds the Avalara request from the billing's fixed-fee or retainer amounts and the given
    ''' transaction rows, and returns the service's response. It returns an empty AvaTaxResponse
    ''' without calling the service when calculation is skipped or no lines are produced. It also
    ''' does so when any line has no tax code, in which case warning -701 is added.
    ''' </summary>
    Private Function getAvalaraTaxes(BillingKey As Int64, FromAddress As ASObject, ToAddress As ASObject, TransactionData As DataTable, Optional forceRecalculate As Boolean = False) As AvaTaxResponse

        Dim avalaraTaxes As New ASObject
        Dim invoiceHeader As New ASObject
        Dim avalaraCompany As ASObject
        Dim avalaraService As AvalaraAvaTax

        Dim GLCompanyKey As Int64

        Dim avalaraLines As New ArrayList
        Dim avalaraExpenseLines As New ArrayList
        Dim avalaraManualLines As New ArrayList

        Dim dr As DataRow, drBilling As DataRow, drAvalaraCompany As DataRow, drFixedFee As DataRow

        Dim dtTax As DataTable
        Dim avalaraTaxLine As ASObject
        Dim avalaraTaxCode As String

        Dim avalaraDirty As Boolean = False
        Dim calculateAvalara As Boolean = False
        Dim avalaraDisableAutoCalculate As Boolean = False


        ' Read here as well, so reCalculateTaxesAvalara and setInvoice follow the same rule.
        avalaraDisableAutoCalculate = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")

        d.RemoveParameters(False)
        d.AddParameter("@BillingKey", BillingKey)
        drBilling = d.ExecuteDataRow("sptBillingGet")
        GLCompanyKey = u.OverrideBlank(drBilling.Item("GLCompanyKey"), 0, "")

        ' The dirty flag is consulted only when auto-calculate is off.
        avalaraDirty = u.OverrideBlank(drBilling.Item("AvalaraDirty"), False, "")

        ' With auto-calculate off there are three cases. Not dirty and not forced sets the flag to
        ' 1 and skips. Forced clears the flag to 0 and calculates. Already dirty and not forced
        ' changes nothing and skips, so the caller gets an empty response.
        If avalaraDisableAutoCalculate Then
            If (Not avalaraDirty) And (Not forceRecalculate) Then
                ' User picked Fixed only to disable auto calculate for taxes of this billing, so flag that this transaction should be processed.
                d.RemoveParameters(False)
                d.AddParameter("@BillingKey", BillingKey)
                d.AddParameter("@AvalaraDirty", 1)
                d.ExecNonQuery("sptBillingUpdateAvalaraDirty")

                ' And we DO NOT recalculate taxes.
                calculateAvalara = False
            End If

            If forceRecalculate Then
                ' User picked Recalculate. Let the parent method call setInvoice(), and run calculate
                ' to update taxes.
                ' Reset avalaraDirty to 0.
                d.RemoveParameters(False)
                d.AddParameter("@BillingKey", BillingKey)
                d.AddParameter("@AvalaraDirty", 0)
                d.ExecNonQuery("sptBillingUpdateAvalaraDirty")

                ' We DO recalculate taxes.
                calculateAvalara = True
            End If

        Else
            ' We always recalculate taxes if auto calculate is not disabled.
            calculateAvalara = True
        End If

        If calculateAvalara Then
            ' Tax-exemption settings come from the company row looked up by the billing's
            ' ClientKey.
            drAvalaraCompany = f.GetCompanyRow(drBilling.Item("ClientKey"))
            avalaraCompany = u.getASObjectFromDataRow(drAvalaraCompany)

            ' Populate Invoice
            avalaraTaxes.Add("data", New ASObject)
            ' The invoice date is today's date at calculation time, and ClientID and HeaderComment
            ' are sent as the fixed strings shown.
            invoiceHeader("InvoiceDate") = Now.Date
            invoiceHeader("ClientID") = "ClientID"
            invoiceHeader("HeaderComment") = "Comment"
            invoiceHeader("AvalaraTaxExempt") = u.OverrideBlank(avalaraCompany("AvalaraTaxExempt"), 0, "")
            invoiceHeader("AvalaraTaxExemptReason") = u.OverrideBlank(avalaraCompany("AvalaraTaxExemptReason"), "")
            avalaraTaxes("data")("invoiceHeader") = invoiceHeader

            ' s supplies manual-line keys and offsets the transaction line keys so that no two
            ' lines share a Key.
            Dim s As Integer
            Dim currentLine As Integer

            ' Method 2 adds one manual line per fixed-fee row of the billing, read with an inline
            ' query.
            If drBilling.Item("BillingMethod") = 2 Then
                d.RemoveParameters(False)
                d.AddParameter("@BillingKey", BillingKey)
                dtTax = d.ExecuteDataTable(CommandType.Text, "Select * FROM tBillingFixedFee bff (nolock) WHERE bff.BillingKey = @BillingKey")

                For s = 0 To dtTax.Rows.Count - 1
                    drFixedFee = dtTax.Rows(s)
                    d.RemoveParameters(False)
                    d.AddParameter("@ClientKey", drBilling.Item("ClientKey"))
                    d.AddParameter("@ProjectKey", drBilling.Item("ProjectKey"))
                    ' The tax-code lookup is narrowed by the fee's entity: a task key for tasks,
                    ' the entity name and key for items, services and work types, or the billing's
                    ' campaign for an estimate. Any other entity searches on client and project
                    ' only.
                    Select Case u.OverrideBlank(drFixedFee.Item("Entity"))
                        Case "tTask"
                            d.AddParameter("@TaskKey", u.OverrideBlank(drFixedFee.Item("EntityKey"), 0, ""))
                        Case "tItem", "tService", "tWorkType"
                            d.AddParameter("@Entity", u.OverrideBlank(drFixedFee.Item("Entity")))
                            d.AddParameter("@EntityKey", u.OverrideBlank(drFixedFee.Item("EntityKey"), 0, ""))
                        Case "tEstimate"
                            If u.OverrideBlank(drBilling.Item("CampaignKey"), 0, "") > 0 Then d.AddParameter("@CampaignKey", u.OverrideBlank(drBilling.Item("CampaignKey")))
                    End Select
                    dr = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

                    avalaraTaxCode = u.OverrideBlank(dr.Item("AvalaraTaxCode"), "")

                    ' One fee without a tax code abandons the whole calculation, and nothing is
                    ' sent to Avalara.
                    If avalaraTaxCode = "" Then
                        appendWarning("-701")
                        Return New AvaTaxResponse(Nothing)
                    Else
                        avalaraTaxLine = New ASObject
                        avalaraTaxLine.Add("LineType", 2)
                        ' Key is the fee row index. After the loop s equals the row count, e.g. 3
                        ' fees get keys 0 to 2 and leave s at 3.
                        avalaraTaxLine.Add("Key", s)
                        avalaraTaxLine.Add("Quantity", 1)
                        avalaraTaxLine.Add("TotalAmount", drFixedFee.Item("Amount"))
                        avalaraTaxLine.Add("AvalaraTaxCode", avalaraTaxCode)
                        avalaraTaxLine.Add("itemCode", "Fixed Amount")
                        avalaraTaxLine.Add("description", drBilling.Item("ProjectName"))
                        If u.OverrideBlank(drBilling.Item("ProjectKey"), 0, "") > 0 Then
                            avalaraTaxLine.Add("TaxAddress", f.GetProjectAddress(drBilling.Item("ProjectKey")))
                        End If
                        avalaraManualLines.Add(avalaraTaxLine)
                    End If
                Next
            End If

            ' Method 3 adds one manual retainer line when RetainerAmount is non-zero. s is still 0
            ' on this path, so the line gets Key 0 and s becomes 1.
            If drBilling.Item("BillingMethod") = 3 Then
                If u.OverrideBlank(drBilling.Item("RetainerAmount"), 0, "", 2) <> 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ClientKey", drBilling.Item("ClientKey"))
                    d.AddParameter("@ProjectKey", drBilling.Item("ProjectKey"))
                    d.AddParameter("@Entity", "tRetainer")
                    d.AddParameter("@EntityKey", u.OverrideBlank(drBilling.Item("EntityKey"), 0, ""))
                    dr = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

                    avalaraTaxCode = u.OverrideBlank(dr.Item("AvalaraTaxCode"), "")

                    If avalaraTaxCode = "" Then
                        appendWarning("-701")
                        Return New AvaTaxResponse(Nothing)
                    Else
                        avalaraTaxLine = New ASObject
                        avalaraTaxLine.Add("LineType", 2)
                        avalaraTaxLine.Add("Key", s)
                        avalaraTaxLine.Add("Quantity", 1)
                        avalaraTaxLine.Add("TotalAmount", drBilling.Item("RetainerAmount"))
                        avalaraTaxLine.Add("AvalaraTaxCode", avalaraTaxCode)
                        avalaraTaxLine.Add("itemCode", "Retainer")
                        avalaraTaxLine.Add("description", u.OverrideBlank(drBilling.Item("RetainerDescription"), "Retainer"))
                        If u.OverrideBlank(drBilling.Item("ProjectKey"), 0, "") > 0 Then
                            avalaraTaxLine.Add("TaxAddress", f.GetProjectAddress(drBilling.Item("ProjectKey")))
                        End If
                        avalaraManualLines.Add(avalaraTaxLine)
                        s += 1
                    End If
                End If
            End If

            ' Each transaction row becomes one labor or expense line keyed currentLine + s + 1.
            ' For example, with s at 3 the first row gets 4, so keys never repeat those of the
            ' manual lines.
            For currentLine = 0 To TransactionData.Rows.Count - 1
                ' Get the avalara taxes for the current line we are processing.
                Dim drLine As DataRow = TransactionData.Rows(currentLine)

                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", drLine.Item("ProjectKey"))
                d.AddParameter("@TaskKey", drLine.Item("TaskKey"))
                d.AddParameter("@Entity", drLine.Item("Type"))
                d.AddParameter("@EntityKey", drLine.Item("ItemKey"))
                dr = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

                avalaraTaxCode = u.OverrideBlank(dr.Item("AvalaraTaxCode"), "")

                If avalaraTaxCode = "" Then
                    appendWarning("-701")
                    Return New AvaTaxResponse(Nothing)

                Else
                    avalaraTaxLine = New ASObject

                    avalaraTaxLine.Add("Key", currentLine + s + 1)
                    avalaraTaxLine.Add("AvalaraTaxCode", avalaraTaxCode)
                    avalaraTaxLine.Add("Type", drLine.Item("Type"))
                    avalaraTaxLine.Add("BilledItem", drLine.Item("TranKey"))
                    avalaraTaxLine.Add("BilledItemName", drLine.Item("ItemName"))
                    avalaraTaxLine.Add("BilledItemID", drLine.Item("ItemID"))
                    If u.OverrideBlank(drLine.Item("ProjectKey"), 0, "") > 0 Then
                        avalaraTaxLine.Add("TaxAddress", f.GetProjectAddress(drLine.Item("ProjectKey")))
                    End If
                    ' Only rows whose Type is exactly LABOR go to the labor array, using hour and
                    ' amount field names; every other type goes to expenses.
                    If drLine.Item("Type") = "LABOR" Then
                        avalaraTaxLine.Add("BilledHours", drLine.Item("Quantity"))
                        avalaraTaxLine.Add("BilledAmount", drLine.Item("BillableCost"))
                        avalaraLines.Add(avalaraTaxLine)
                    Else
                        avalaraTaxLine.Add("Quantity", drLine.Item("Quantity"))
                        avalaraTaxLine.Add("AmountBilled", drLine.Item("BillableCost"))
                        avalaraExpenseLines.Add(avalaraTaxLine)
                    End If
                End If

            Next

            ' With no lines at all the service is not called.
            If avalaraExpenseLines.Count > 0 Or avalaraLines.Count > 0 Or avalaraManualLines.Count > 0 Then
                avalaraTaxes("data")("expenses") = avalaraExpenseLines.ToArray
                avalaraTaxes("data")("labor") = avalaraLines.ToArray
                avalaraTaxes("data")("manualLines") = avalaraManualLines.ToArray

                avalaraTaxes("data")("fromAddress") = FromAddress
                avalaraTaxes("data")("toAddress") = ToAddress

                ' A service instance is created per call for the billing's GL company, and its
                ' result for entity tBilling goes back to callers, which read totalTax from it.
                avalaraService = New AvalaraAvaTax(companyKey, userKey, GLCompanyKey, True)
                Return avalaraService.createSalesTaxTransactionDORLEMEX(avalaraTaxes, "tBilling", BillingKey)
            Else
                Return New AvaTaxResponse(Nothing)
            End If
        Else
            Return New AvaTaxResponse(Nothing)
        End If

    End Function

    ''' <summary>
    ''' Adds only the header table for a child billing, calling the same procedure as setInvoice but
    ''' with ForceThisKey 1. It makes no Avalara adjustment and adds no invoiceLines.
    ''' </summary>
    Private Sub setChildInvoice(billingKey)

        Dim ds As DataSet
        d.RemoveParameters(False)
        d.AddParameter("@ParamBillingKey", billingKey)
        d.AddParameter("@ForceThisKey", 1)
        ds = d.ExecuteDataset("spBillingGetInvoiceTempLines")
        addTable(ds.Tables(0), "invoiceHeader") 'Defined before tasks/projects, so we can overwrite the invoices with a specific invoice.

    End Sub

    ''' <summary>
    ''' Remote entry point that checks access to the billing and then has setUnappliedInvoices fill
    ''' the response, filtered by status and showAll.
    ''' </summary>
    Public Function getUnappliedInvoices(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0, "")
        ' CByte accepts 0 to 255, so a larger status value throws an OverflowException.
        Dim status As Byte = CByte(u.OverrideBlank(parms("status"), 0, ""))
        Dim showAll As Long = u.OverrideBlank(parms("showAll"), 0, "")

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        setUnappliedInvoices(billingKey, status, showAll)
        Return setResponse()

    End Function

End Class
End Namespace
