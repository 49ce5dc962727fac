' Serves the client invoice screen by filling the shared data object with invoice header, detail
' tables, lookup lists and tax data, then returning it through setResponse. Each public method
' follows the same order: initRequest, an access check on the invoice, queries through the shared
' cmd object, then setResponse. Every query clears cmd's parameters first, because one command
' object is reused for each call. loadModule builds the full initial payload, while refreshModule
' and refreshHeader rebuild smaller parts of it after edits. Avalara tax steps run only when the
' company's AvalaraEnabled preference is nonzero.
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing

	Partial Public Class ClientInvoice
        Inherits RemoteObjectHandler
        Implements IValidation


        ''' <summary>
        ''' Builds the full payload for opening an invoice: package setup, header, detail tables,
        ''' requested lookup lists, bottom summary, attachments, GL company access, an optional
        ''' Avalara transaction and a BillFrom flag.
        ''' </summary>
        Public Function loadModule(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            ' When initRequest fails, the response it already prepared is returned unchanged.
            If Not Me.initRequest(request, True, False) Then Return response

            ' A blank or missing InvoiceKey becomes 0.
            Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

            ' The preference is read as a number, and any nonzero value turns on the Avalara
            ' branches below.
            Dim avalaraOn As Long = OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraEnabled"), 0, "")

            ' Rights are the same for editing and viewing from a UI standpoint
            If Not Me.checkAccess("tInvoice", InvoiceKey, "billingeditinvoice", True, False, False, "") And Not Me.checkAccess("tInvoice", InvoiceKey, "billingviewclientinvoice", True, False, False, "") Then
                ' Access is refused only when both checks fail, so either the edit right or the
                ' view right is enough to open the screen.
                Return Me.setResponseAccessDenied
            End If

            'load help articles for all pages in package
            Dim menuNames As String = "adminUserSettings,billingeditinvoice,billingviewclientinvoice,billingviewclientinvoice,billingtransfertran,billingunwriteofftran,billingedittran,adminsetup_billing"
            ' Both strings are comma-separated and go to packageSetup, which loads help articles
            ' for these menu codes.
            menuNames &= ",gl_currencyrates,accteditanytime,gl_postclientinvoice,gl_unpost,adminsetup_GLSettings,menu_todayAccounting"

            ' These company preference names are packaged for the client in the same packageSetup
            ' call.
            Dim preferenceNames As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments"
            preferenceNames &= ",UseOffice,RequireOffice,RequireOfficeOnHeaders,UseDepartment,RequireDepartment,RequireTasks,UseItems"
            preferenceNames &= ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName"
            preferenceNames &= ",DefaultARLineFormat,DefaultSalesAccountNumber,DefaultSalesAccountName,DefaultSalesAccountKey"
            preferenceNames &= ",RequireGLAccounts,AdvBillAccountNumber,AdvBillAccountName,AdvBillAccountKey"
            preferenceNames &= ",MultiCurrency,CurrencyID,SetInvoiceNumberOnApproval,DefaultARApprover,PostSalesUsingDetail,SetTaxableOnInvoice"
            preferenceNames &= ",FirstMonth,ShowInactiveInCriteria,EnableInvoiceEstimateLayouts"
            preferenceNames &= ",ARInvoiceToPostingDate,AvalaraEnabled,RestrictToGLCompany"

            Dim listNames As String = ""
            ' Sub-list names are pipe-separated, unlike the comma-separated menu and preference
            ' strings.
            Dim subListNames As String = "clientInvoiceLine|clientInvoiceExpense|clientInvoiceLabor"
            Dim dependentTableNames As String = ""

            Me.packageSetup(data, listNames, menuNames, preferenceNames, subListNames, dependentTableNames)

            ' WebDAV is initialised when the client sends loadWebDav = 1, or on a first load when
            ' the "loaded" flag is not set.
            If OverrideBlank(parms("loadWebDav"), 0, "") = 1 Or Not Me.loaded("loaded") Then
                WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If

            'get invoice detail
            cmd.RemoveParameters(False)
            ' AllDetails and Platinum are both set to 1 so that sptInvoiceGetDetail returns the
            ' header plus the eight detail result sets read below.
            cmd.AddParameter("@InvoiceKey", InvoiceKey, 0, 0)
            cmd.AddParameter("@AllDetails", 1, 0, 0)
            cmd.AddParameter("@Platinum", 1, 0, 0)

            Dim ds As DataSet = cmd.ExecuteDataset("sptInvoiceGetDetail")

            ' A key that matches no invoice gets the same access-denied response as a forbidden
            ' one.
            If ds.Tables(0).Rows.Count = 0 Then
                Return Me.setResponseAccessDenied
            End If

            'load Invoice header
            Dim drInvoice As DataRow = ds.Tables(0).Rows(0)

            'Add header info with all columns to data object
            Dim aso As New com.TheSilentGroup.Fluorine.ASObject
            ' The header keeps every column of the first row of result set 0.
            aso = getASObjectFromDataRow(drInvoice, False)
            data.Add("header", aso)

            'add detail tables to data
            Me.addTable(ds.Tables(1), "lines", "")
            ' Each table index depends on the result-set order of sptInvoiceGetDetail, and
            ' changing that order would put data under the wrong keys.
            Me.addTable(ds.Tables(2), "labor", "")
            Me.addTable(ds.Tables(3), "expenses", "")
            Me.addTable(ds.Tables(4), "invoicelinetaxes", "")
            Me.addTable(ds.Tables(5), "addresses", "")
            Me.addTable(ds.Tables(6), "payments", "")
            Me.addTable(ds.Tables(7), "splits", "")
            Me.addTable(ds.Tables(8), "taxavalara", "")

            'add lookup lists to data
            data.Add("lists", New com.TheSilentGroup.Fluorine.ASObject)
            ' The client names its lookup lists in a pipe-separated parameter; an empty string
            ' still yields one empty code and one spInitLoad call.
            Dim listCodes As String() = parms("lists").ToString.Split("|")
            Dim x As Integer
            For x = 0 To listCodes.Length - 1
                Dim listCode As String = listCodes(x)

                cmd.RemoveParameters(False)
                cmd.AddParameter("@List", listCode, 0, 0)
                ' Each list code may have its own CheckTime_<code> parameter, which is passed to
                ' spInitLoad along with company and user.
                cmd.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & listCodes(x)))), 0, 0)
                cmd.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
                cmd.AddParameter("@UserKey", Me.userKey, 0, 0)

                Dim dt As DataTable = cmd.ExecuteDataTable("spInitLoad")

                ' When cmd.Populated is false, nothing is added for that code, so the key is
                ' absent from "lists".
                If cmd.Populated Then

                    ' These list codes are reshaped by packageLookupList, which takes a display
                    ' column and a key column, with extra columns in the later arguments. Any
                    ' other code is sent as the raw table.
                    If listCodes(x) = "tCurrencyCompany" Then
                        data("lists").Add(listCodes(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))

                    ElseIf listCodes(x) = "tPaymentTerms" Then
                        data("lists").Add(listCodes(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "TermsDescription", "PaymentTermsKey", "", "DueDays", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))

                    ElseIf listCodes(x) = "tInvoiceTemplate" Then
                        data("lists").Add(listCodes(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "TemplateName", "InvoiceTemplateKey", "", "", "Active", False, False, 0, "All", "", "", False, 0, "Is Blank"))

                        ' Templates are sent twice: as the packaged lookup and as the full table
                        ' under tInvoiceTemplateFull.
                        data("lists").Add("tInvoiceTemplateFull", dt)

                    ElseIf listCodes(x) = "tGLCompanyMap" Then
                        data("lists").Add(listCodes(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "GLCompanyName", "GLCompanyKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))

                    ElseIf listCodes(x) = "tUser" Then
                        data("lists").Add(listCodes(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "UserName", "UserKey", "", "UserKey|UserName|Active|CompanyKey", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))

                    Else
                        data("lists").Add(listCodes(x), dt)

                    End If
                End If
            Next

            ''get invoice.headerSummary for bottom panel
            data.Add("summary", Me.loadBottomSummary(InvoiceKey))

            '-------------------------------------------------
            ' Add access logging History info
            '-------------------------------------------------

            Dim invoiceNum As String = ""

            If Not aso Is Nothing Then
                ' The history entry uses the invoice number, or "Invoice" when that column is
                ' blank.
                invoiceNum = OverrideBlank(aso("InvoiceNumber"), "Invoice")
                logAppHistory(Me.companyKey, Me.userKey, "Billing", "billing.invoices.edit", InvoiceKey, invoiceNum, "", "i-billing", False, "")
            End If


            '-------------------------------------------------
            ' Added Attachments
            '-------------------------------------------------
            If InvoiceKey > 0 Then
                ' Attachments are fetched only for a positive key, so for key 0 the "attachments"
                ' entry is not added.
                cmd.RemoveParameters(False)
                cmd.AddParameter("@AssociatedEntity", "tInvoice", 0, 0)
                cmd.AddParameter("@EntityKey", InvoiceKey, 0, 0)
                Dim dt As DataTable = cmd.executeDataTable("sptAttachmentGetEntityList")
                data.Add("attachments", dt)
            End If

            cmd.RemoveParameters(False)
            ' The GL company access list for the company covers offices and GL accounts, and is
            ' added under "glcompanyaccess".
            cmd.AddParameter("@CompanyKey", companyKey, 0, 0)
            cmd.AddParameter("@Entity1", "tOffice", 0, 0)
            cmd.AddParameter("@Entity2", "tGLAccount", 0, 0)
            addTable(cmd.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess", "")


            '-------------------------------------------------
            ' Added Avalara
            '-------------------------------------------------
            If Not avalaraOn = 0 Then
                Dim tranByCode As com.TheSilentGroup.Fluorine.ASObject

                ' The transaction is looked up live through Avalara, and CInt requires the key to
                ' fit in an Integer.
                tranByCode = getAvalaraTransactionByCode(CInt(InvoiceKey))

                ' Success objects have no "error" key, so the default False lets them through.
                ' Failure objects are left out of the response.
                If Not OverrideBlank(tranByCode("error"), False, "") Then
                    data.Add("avalaraTransaction", tranByCode)
                End If

                If OverrideBlank(aso.Item("ParentInvoice"), 0, "") > 0 And OverrideBlank(aso.Item("PercentageSplit"), 0.0, "", 2) > 0 Then
                End If

            End If

            cmd.RemoveParameters(False)
            cmd.AddParameter("@InvoiceKey", InvoiceKey, 0, 0)


            ' ExecScalar returns the first column of the first row. This query gives 1 when at
            ' least one line of the invoice has BillFrom = 2, and OverrideNull turns the no-row
            ' result into 0. The value is therefore a 0/1 flag rather than a line count.
            Dim sql As String = "SELECT 1 from "
            sql &= "tInvoiceLine il (nolock) "
            sql &= "WHERE InvoiceKey = @InvoiceKey "
            sql &= "AND BillFrom = 2"
            Dim clientTransactionCount As Long = OverrideNull(cmd.ExecScalar(CommandType.Text, sql), 0L)

            data.Add("clientTransactionCount", clientTransactionCount)

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Rebuilds the header, line, labor, expense, tax, payment and Avalara tables plus the
        ''' summary after an edit. Addresses and splits are skipped, and unlike loadModule only the
        ''' edit right is accepted.
        ''' </summary>
        Public Function refreshModule(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not Me.initRequest(request, True, False) Then Return response

            Dim refreshInvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

            'check for right to edit
            If Not Me.checkAccess("tInvoice", refreshInvoiceKey, "billingeditinvoice", True, False, False, "") Then Return Me.setResponseAccessDenied

            Dim avalaraOn As Long = OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraEnabled"), 0, "")

            'get invoice detail
            cmd.RemoveParameters(False)
            ' The key is read again from parms and is the same value as refreshInvoiceKey.
            cmd.AddParameter("@InvoiceKey", OverrideBlank(parms("InvoiceKey"), 0, ""), 0, 0)
            cmd.AddParameter("@AllDetails", 1, 0, 0)
            cmd.AddParameter("@Platinum", 1, 0, 0)
            Dim ds As DataSet = cmd.ExecuteDataset("sptInvoiceGetDetail")
            If ds.Tables(0).Rows.Count = 0 Then
                Return Me.setResponseAccessDenied
            End If

            'load Invoice header
            Dim drInvoice As DataRow = ds.Tables(0).Rows(0)

            'Add header info with all columns to data object
            Dim aso As New com.TheSilentGroup.Fluorine.ASObject
            aso = getASObjectFromDataRow(drInvoice, False)

            ' The comparison binds before And, so this is avalaraOn And (ProjectKey > 0), where
            ' True acts as -1. Example: avalaraOn = 1 and ProjectKey = 42 give 1 And -1 = 1, so
            ' the branch runs. ProjectKey = 0 gives 1 And 0 = 0, so it is skipped.
            If ((avalaraOn And OverrideBlank(aso("ProjectKey"), 0, "") > 0) <> 0) Then
                cmd.RemoveParameters(False)
                cmd.AddParameter("@ProjectKey", aso("ProjectKey"), 0, 0)
                Dim drAddresses As DataRow = cmd.ExecuteDataRow("sptProjectAddressGet")
                If Not drAddresses Is Nothing Then
                    ' The project's tax address replaces the invoice's own only when the project
                    ' has a positive TaxAddressKey. Otherwise the header keeps its stored values.
                    If OverrideBlank(drAddresses("TaxAddressKey")) > 0 Then
                        aso("TaxAddressKey") = drAddresses("TaxAddressKey")
                        aso("TaxAddressName") = drAddresses("TaxAddressName")
                    End If
                End If
            End If

            data.Add("header", aso)

            'add detail tables to data
            Me.addTable(ds.Tables(1), "lines", "")
            Me.addTable(ds.Tables(2), "labor", "")
            Me.addTable(ds.Tables(3), "expenses", "")
            Me.addTable(ds.Tables(4), "invoicelinetaxes", "")
            Me.addTable(ds.Tables(6), "payments", "")
            Me.addTable(ds.Tables(8), "taxavalara", "")

            'get invoice.headerSummary for bottom panel
            data.Add("summary", Me.loadBottomSummary(OverrideBlank(parms("InvoiceKey"), 0, "")))

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Refreshes just the header, summary and, with Avalara on, the tax table, using the same
        ''' edit-right check as refreshModule.
        ''' </summary>
        Public Function refreshHeader(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not Me.initRequest(request, True, False) Then Return response

            Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

            'check for right to edit
            If Not Me.checkAccess("tInvoice", InvoiceKey, "billingeditinvoice", True, False, False, "") Then Return Me.setResponseAccessDenied

            Dim avalaraOn As Long = OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraEnabled"), 0, "")


            cmd.RemoveParameters(False)
            cmd.AddParameter("@InvoiceKey", InvoiceKey, 0, 0)
            ' The header comes straight from the tInvoice table rather than from
            ' sptInvoiceGetDetail, so it holds only that table's columns. A missing row is treated
            ' as access denied.
            Dim drInvoice As DataRow = cmd.ExecuteDataRow(CommandType.Text, "select * from tInvoice (nolock) where InvoiceKey = @InvoiceKey")
            If drInvoice Is Nothing Then
                Return Me.setResponseAccessDenied
            End If

            'Add header info with all columns to data object
            Dim aso As New com.TheSilentGroup.Fluorine.ASObject
            aso = getASObjectFromDataRow(drInvoice, False)

            ' This uses the same bitwise test and tax-address override as refreshModule, so the
            ' two header refreshes give matching results.
            If ((avalaraOn And OverrideBlank(aso("ProjectKey"), 0, "") > 0) <> 0) Then
                cmd.RemoveParameters(False)
                cmd.AddParameter("@ProjectKey", aso("ProjectKey"), 0, 0)
                Dim drAddresses As DataRow = cmd.ExecuteDataRow("sptProjectAddressGet")
                If Not drAddresses Is Nothing Then
                    If OverrideBlank(drAddresses("TaxAddressKey")) > 0 Then
                        aso("TaxAddressKey") = drAddresses("TaxAddressKey")
                        aso("TaxAddressName") = drAddresses("TaxAddressName")
                    End If
                End If
            End If

            data.Add("header", aso)

            ''get invoice.headerSummary for bottom panel
            data.Add("summary", Me.loadBottomSummary(InvoiceKey))


            If avalaraOn <> 0 Then
                ' The Avalara tax rows go under the same "taxavalara" key that the other two
                ' methods fill from result set 8.
                data.Add("taxavalara", getAvalaraTaxes(CInt(InvoiceKey)))
            End If

            Return Me.setResponse
        End Function

        ''' <summary>
        ''' Returns the stored Avalara tax rows for one invoice. refreshHeader uses this in place of
        ''' a full sptInvoiceGetDetail call.
        ''' </summary>
        Private Function getAvalaraTaxes(invoiceKey As Integer) As DataTable
            Dim dt As DataTable
            cmd.RemoveParameters(False)
            cmd.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
            dt = cmd.ExecuteDataTable("sptInvoiceTaxAvalaraGet")
            Return dt
        End Function

        ''' <summary>
        ''' Looks up the invoice's Avalara transaction by invoice number. On failure it returns an
        ''' object holding only "error" = True and "errorMessage". On success it returns the AvaTax
        ''' response object as is.
        ''' </summary>
        Public Function getAvalaraTransactionByCode(invoiceKey As Integer) As com.TheSilentGroup.Fluorine.ASObject
            Dim tran As com.TheSilentGroup.Fluorine.ASObject

            tran = New com.TheSilentGroup.Fluorine.ASObject
            Dim aso As com.TheSilentGroup.Fluorine.ASObject = getASObjectFromDataRow(f.GetInvoiceRow(invoiceKey), False)

            ' When the invoice row cannot be turned into an object, the caller gets an error
            ' object instead of an exception.
            If aso Is Nothing Then
                tran("error") = True
                tran("errorMessage") = "No invoice exists."
                Return tran
            End If

            ' The tax client is built for this company and user and for the invoice's GL company,
            ' which is 0 when blank.
            Dim avalara As New GALTEVIO.Framework.AvalaraAvaTax(Me.companyKey, Me.userKey, OverrideBlank(aso("GLCompanyKey"), 0, ""), False)
            Dim resp As GALTEVIO.Framework.AvaTaxResponse = New GALTEVIO.Framework.AvaTaxResponse(Nothing)

            ' The invoice number serves as the transaction code, with the key passed alongside it.
            resp = avalara.getTransactionByCode(OverrideBlank(aso("InvoiceNumber")), invoiceKey)

            ' Either a non-empty errorMessage or the hasError flag counts as failure, so a
            ' response that sets only one of them is still rejected.
            If OverrideBlank(resp.errorMessage).Length > 0 Or resp.hasError Then
                tran("error") = True
                tran("errorMessage") = resp.errorMessage
                Return tran
            End If

            Return resp.resp
        End Function

    End Class

End Namespace
