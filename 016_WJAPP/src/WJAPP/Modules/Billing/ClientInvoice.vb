' Serves remote requests for client invoices. It lists and searches invoices, loads the lookup
' lists and GL/currency defaults an add-invoice screen needs, and inserts a new invoice. Each
' public handler first calls initRequest and returns its response unchanged when that fails. It
' then checks a right or record access, fills data through the shared db object and ends with
' setResponse. Every database call begins with db.RemoveParameters, so each call starts from an
' empty parameter set. Insertion runs sptInvoiceInsertPlat and maps negative return codes to error
' codes; on success it rolls up the project, optionally calculates taxes through Avalara, logs the
' event and raises the billing-updated notification.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports MELVOTRO.Shared
Imports WJAPP.Framework
Imports WJAPP.Framework.DBCurrencyUtility
Imports WJAPP.Framework.DBCurrencyUtility.CurrencyRoundMethod
Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic

Namespace WJAPP.Modules.Billing
    Partial Public Class ClientInvoice
        Inherits RemoteObjectHandler
        Implements IValidation

        Private bForceApprovalEmails As Boolean = True
        Private validateAddress As Boolean = False
        Private Const ACTION_UNAPPLIED = "Unapplied"
        Protected invoiceKeys As String = ""
        Protected mhtStatus As New Hashtable
        Private mlClientKey As Long
        Private mlGLCompanyKey As Long
        Private miUseGLCompany As Integer
        Private mlClassKey As Long
        Private mdteCheckDate As Date
        Private mlInvoiceKey As Long
        Private bError As Boolean

        ''' <summary>
        ''' Passes the current company and user, the Invoice entity type and False to
        ''' Worksheet.billingUpdatedRTN; insertData calls this only after sptInvoiceGet returns a
        ''' row for the invoice.
        ''' </summary>
        Private Sub clientInvoiceUpdatedRTN(invoiceKey As Long)
            Worksheet.billingUpdatedRTN(companyKey, userKey, invoiceKey, Worksheet.RTNUpdateEntity.Invoice, False)
        End Sub

        ''' <summary>
        ''' The billingeditinvoice right is checked before anything is packaged. packageSetup runs
        ''' only when loaded("loaded") is false, so a repeated init just returns the response.
        ''' </summary>
        Public Function init(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)

            If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

            Dim includes As String = ""
            Dim rights As String = "billingeditinvoice"
            Dim lists As String = ""

            If Not loaded("loaded") Then packageSetup(data, includes, rights, lists)
            Return setResponse()
        End Function


        Public Function getList(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return (response)

            Dim dt As DataTable
            Dim SearchText As String = OverrideBlank(parms.Item("searchText"))
            ' A missing projectKey falls back to 0 through OverrideBlank and is turned into text
            ' here; VB converts it back to Long for the ProjectKey parameter of searchInvoices.
            Dim ProjectKey As String = OverrideBlank(parms.Item("projectKey"), 0, "").ToString
            dt = searchInvoices(SearchText, ProjectKey)

            addTable(dt, "invoices", "")
            Return setResponse()

        End Function

        Private Function searchInvoices(ByVal SearchText As String, ByVal ProjectKey As Long) As DataTable
            Dim dt As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", DBNull.Value)
            db.AddParameter("@Search", DBValue(SearchText))
            db.AddParameter("@ProjectKey", DBValue(ProjectKey, 0))
            dt = db.ExecuteDataTable("sptInvoiceGetAppList")
            Return dt
        End Function


        Public Function getInvoices(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)
            Dim EntityKey As Long = OverrideBlank(parms.Item("EntityKey"), 0, "")
            ' EntityKey is both the tCompany record checked for access and the client key the
            ' listing is filtered by, so invoices come back only for a company that passes
            ' checkAccess.
            If Not checkAccess("tCompany", EntityKey) Then Return setResponseAccessDenied()

            Dim includes As String = ""
            Dim rights As String = "billingeditinvoice,adminUserSettings"
            Dim lists As String = ""

            ' Unlike init, this passes the connectionsInvoices name to packageSetup and asks for
            ' adminUserSettings alongside billingeditinvoice.
            If Not loaded("loaded") Then packageSetup(data, includes, rights, lists, "connectionsInvoices")

            dt = getInvoices(EntityKey)
            addTable(dt, "invoices")

            Return setResponse()

        End Function

        Private Function getInvoices(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptInvoiceGetClientListing")
            Return dt
        End Function

        Public Function getRetainerInvoices(ByVal request As ASObject) As ASObject
            Dim dt As DataTable
            If Not initRequest(request) Then Return (response)
            Dim retainerKey As Long = OverrideBlank(parms.Item("EntityKey"), 0, "")
            ' sptRetainerGetInvoiceList receives only the retainer key and no company or user, so
            ' this tRetainer access check is what ties the request to the caller before invoices
            ' are returned.
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()
            Dim countOnly As Boolean = OverrideBlank(parms.Item("countOnly"), False)

            addTable(getRetainerInvoices(retainerKey), "invoices")
            Return setResponse()

        End Function

        Private Function getRetainerInvoices(ByVal retainerKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@RetainerKey", retainerKey)
            dt = db.ExecuteDataTable("sptRetainerGetInvoiceList")
            Return dt
        End Function

        Public Function loadAddModule(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)
            If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

            ' The includes string carries right names, and settings names the company settings the
            ' add screen reads for class, office, department, GL company, default sales, AR and
            ' advance-billing accounts, currency and invoice options.
            Dim includes As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran,gl_currencyrates,cm_editacctinfo"
            Dim settings As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
            settings &= ",UseOffice,RequireOffice,RequireOfficeOnHeaders,UseDepartment,RequireDepartment"
            settings &= ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,DefaultGLCCurrencyID"
            settings &= ",DefaultSalesAccountNumber,DefaultSalesAccountName,DefaultSalesAccountKey"
            settings &= ",DefaultARAccountNumber,DefaultARAccountName,DefaultARAccountKey,RequireGLAccounts"
            settings &= ",MultiCurrency,CurrencyID,SetTaxableOnInvoice,EnableInvoiceEstimateLayouts"
            settings &= ",ARInvoiceToPostingDate,AdvBillAccountNumber,AdvBillAccountName,AdvBillAccountKey"
            Dim rights As String = ""
            Dim lists As String = ""
            Dim tables As String = ""
            packageSetup(data, rights, includes, settings, lists, tables)
            data.Add("lists", New ASObject)

            ' The request must carry a lists value. It is split on "|" and spInitLoad runs once
            ' per name with that name's CheckTime_ value; for example, "tPaymentTerms|tOffice"
            ' makes two calls that read CheckTime_tPaymentTerms and CheckTime_tOffice.
            Dim items As String() = parms.Item("lists").ToString.Split("|")
            For i As Integer = 0 To items.Length - 1
                Dim item As String = items(i)
                db.RemoveParameters()
                db.AddParameter("@List", item)
                db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms.Item("CheckTime_" & items(i)))))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("spInitLoad")
                ' A list that comes back empty gets no entry under lists at all. tCurrencyCompany,
                ' tPaymentTerms and tInvoiceTemplate are reshaped by packageLookupList into
                ' description and key pairs; any other name is returned as the raw table.
                If db.Populated Then
                    Select Case items(i)
                        Case "tCurrencyCompany"
                            data.Item("lists").Add(items(i), LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                        Case "tPaymentTerms"
                            data.Item("lists").Add(items(i), LookupUtils.packageLookupList(dt, "TermsDescription", "PaymentTermsKey"))
                        Case "tInvoiceTemplate"
                            data.Item("lists").Add(items(i), LookupUtils.packageLookupList(dt, "TemplateName", "InvoiceTemplateKey"))
                        Case Else
                            data.Item("lists").Add(items(i), dt)
                    End Select
                End If
            Next

            Return setResponse()

        End Function

        Public Function getProjectAddDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)

            Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0, "")

            ' Every join is a left outer join from tProject, so an existing project still yields
            ' one row when its GL company, client, accounts, currencies or billing manager are
            ' missing, with those columns null. Because projectKey is a Long, its concatenation
            ' adds only digits. The project's currency and the client's currency are returned side
            ' by side.
            Dim sSQL As String = "select p.GLCompanyKey, glc.GLCompanyID , glc.GLCompanyName, p.ClientKey, cl.CustomerID, cl.CompanyName as ClientName " & vbCrLf
            sSQL &= ",cl.DefaultSalesAccountKey, gla.AccountNumber as DefaultSalesAccountNumber, gla.AccountName  as DefaultSalesAccountName " & vbCrLf
            sSQL &= ", cl.DefaultARAccountKey, glar.AccountNumber as DefaultARAccountNumber, glar.AccountName as DefaultARAccountName" & vbCrLf
            sSQL &= ", cur.CurrencyID, cur.Description as CurrencyDescription " & vbCrLf
            sSQL &= ", curcl.CurrencyID as ClientCurrencyID, curcl.Description as ClientCurrencyDescription " & vbCrLf
            ' With first name "Ann" and last name "Lee" this gives "Ann Lee"; a null first name
            ' gives "Lee"; both null give an empty string.
            sSQL &= ", p.BillingManagerKey, isnull(bm.FirstName + ' ', '') + isnull(bm.LastName, '') as BillingManagerName " & vbCrLf
            sSQL &= " from tProject p (nolock) " & vbCrLf
            sSQL &= " left outer join tGLCompany glc (nolock) on p.GLCompanyKey = glc.GLCompanyKey " & vbCrLf
            sSQL &= " left outer join tCompany cl (nolock) on p.ClientKey = cl.CompanyKey " & vbCrLf
            sSQL &= " left outer join tGLAccount gla (nolock) on cl.DefaultSalesAccountKey = gla.GLAccountKey " & vbCrLf
            sSQL &= " left outer join tGLAccount glar (nolock) on cl.DefaultARAccountKey = glar.GLAccountKey " & vbCrLf
            sSQL &= " left outer join tCurrency cur (nolock) on p.CurrencyID = cur.CurrencyID " & vbCrLf
            sSQL &= " left outer join tCurrency curcl (nolock) on cl.CurrencyID = curcl.CurrencyID " & vbCrLf
            sSQL &= " left outer join tUser bm (nolock) on p.BillingManagerKey = bm.UserKey " & vbCrLf
            sSQL &= " where p.ProjectKey = " & projectKey
            data.Item("project") = db.ExecuteASObject(CommandType.Text, sSQL)
            Return setResponse()

        End Function

        Public Function getClientAddDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)

            ' Works like getProjectAddDefaults but is keyed on the client alone, returning its
            ' default sales and AR accounts and its currency. The left joins keep the client row
            ' when any lookup is missing.
            Dim clientKey As Long = OverrideBlank(parms.Item("ClientKey"), 0, "")

            Dim sSQL As String = "select c.DefaultSalesAccountKey, gla.AccountNumber as DefaultSalesAccountNumber, gla.AccountName  as DefaultSalesAccountName " & vbCrLf
            sSQL &= ", c.DefaultARAccountKey, glaAR.AccountNumber as DefaultARAccountNumber, glaAR.AccountName  as DefaultARAccountName " & vbCrLf
            sSQL &= ", c.CurrencyID, cur.Description as CurrencyDescription " & vbCrLf
            sSQL &= ", c.CurrencyID, cur.Description as CurrencyDescription " & vbCrLf
            sSQL &= " from tCompany c (nolock) " & vbCrLf
            sSQL &= " left outer join tGLAccount gla (nolock) on c.DefaultSalesAccountKey = gla.GLAccountKey " & vbCrLf
            sSQL &= " left outer join tGLAccount glaAR (nolock) on c.DefaultARAccountKey = glaAR.GLAccountKey " & vbCrLf
            sSQL &= " left outer join tCurrency cur (nolock) on c.CurrencyID = cur.CurrencyID " & vbCrLf
            sSQL &= " where c.CompanyKey = " & clientKey
            data.Item("client") = db.ExecuteASObject(CommandType.Text, sSQL)
            Return setResponse()

        End Function
        Public Function insertData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return (response)

            If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

            ' A blank AvalaraEnabled preference counts as 0, which skips the tax calculation after
            ' a successful insert.
            Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")

            Dim invoice As ASObject = parms.Item("invoice")
            Dim projectKey As Long = OverrideBlank(invoice.Item("ProjectKey"), 0, "")
            Dim clientKey As Long = OverrideBlank(invoice.Item("ClientKey"), 0, "")
            Dim glCompanyKey As Long = OverrideBlank(invoice.Item("GLCompanyKey"), 0, "")
            Dim officeKey As Long = OverrideBlank(invoice.Item("OfficeKey"), 0, "")
            Dim departmentKey As Long = OverrideBlank(invoice.Item("DepartmentKey"), 0, "")
            Dim classKey As Long = OverrideBlank(invoice.Item("ClassKey"), 0, "")
            Dim advanceBill As Long = OverrideBlank(invoice.Item("AdvanceBill"), 0, "")
            Dim salesAccountKey As Long = OverrideBlank(invoice.Item("SalesAccountKey"), 0, "")
            Dim arAccountKey As Long = OverrideBlank(invoice.Item("ARAccountKey"), 0, "")
            Dim invoiceAmount As Double = OverrideBlank(invoice.Item("InvoiceAmount"), 0.0#, "", 2)
            ' Blank invoice and posting dates default to Today, and blank key fields default to 0
            ' through OverrideBlank.
            Dim invoiceDate As String = OverrideBlank(invoice.Item("InvoiceDate"), Today)
            Dim postingDate As String = OverrideBlank(invoice.Item("PostingDate"), Today)
            Dim currencyID As String = OverrideBlank(invoice.Item("CurrencyID"), "")
            Dim liabilityAccountKey As Long = OverrideBlank(invoice.Item("LiabilityAccountKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ProjectKey", DBValue(projectKey, 0))
            db.AddParameter("@ClientKey", DBValue(clientKey, 0))
            db.AddParameter("@GLCompanyKey", DBValue(glCompanyKey, 0))
            db.AddParameter("@OfficeKey", DBValue(officeKey, 0))
            db.AddParameter("@DepartmentKey", DBValue(departmentKey, 0))
            db.AddParameter("@ClassKey", DBValue(classKey, 0))
            db.AddParameter("@AdvanceBill", advanceBill)
            db.AddParameter("@SalesAccountKey", DBValue(salesAccountKey, 0))
            db.AddParameter("@ARAccountKey", DBValue(arAccountKey, 0))
            db.AddParameter("@InvoiceAmount", invoiceAmount)
            db.AddParameter("@InvoiceDate", invoiceDate)
            db.AddParameter("@PostingDate", postingDate)
            db.AddParameter("@HeaderComment", DBValue(OverrideBlank(invoice.Item("HeaderComment"), "")))
            db.AddParameter("@CurrencyID", DBValue(currencyID))
            ' Both exchange rates default to 1.0 when the request leaves them blank, so a request
            ' without rates is sent with a rate of 1.
            db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(invoice.Item("ExchangeRate"), 1.0#, "", 6), 24, 7)
            db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(invoice.Item("GLCExchangeRate"), 1.0#, "", 6), 24, 7)
            db.AddParameter("@LiabilityAccountKey", DBValue(liabilityAccountKey, 0))
            ' The procedure hands back the new invoice key through @oIdentity, which is read only
            ' when the return value is not negative.
            db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            db.ExecNonQuery("sptInvoiceInsertPlat")
            Dim invoiceKey As Long
            ' Negative return values are decoded by range. From -1000 down to -1999 the value is
            ' offset by 1000: -1012 gives error -4, -1011 gives -3, -1001 gives -2, and any other
            ' value, such as -1000, gives -5. At -2000 and below it is offset by 2000: -2002 gives
            ' -4, -2001 gives -3, and others, such as -2000, give -6. Exactly -1 gives -7. The
            ' ranges do not overlap, so at most one error is appended, and -2 through -999 append
            ' none.
            If db.ReturnValue < 0 Then
                If ((db.ReturnValue > -2000) And (db.ReturnValue <= -1000)) Then
                    Select Case db.ReturnValue + 1000
                        'No functional rate exists for this company, invoice currency
                        Case -12
                            appendError("-4", "row")
                            'No transactional rate exists for this company, invoice currency
                        Case -11
                            appendError("-3", "row")
                        Case -1
                            appendError("-2", "row")
                        Case Else
                            appendError("-5", "row")
                    End Select
                End If

                If Not (db.ReturnValue > -2000) Then
                    Select Case db.ReturnValue + 2000
                        Case -2
                            'No functional rate exists for this company, invoice currency
                            appendError("-4", "row")
                            'No transactional rate exists for this company, invoice currency
                        Case -1
                            appendError("-3", "row")
                        Case Else
                            appendError("-6", "row")
                    End Select
                End If

                If db.ReturnValue = -1 Then
                    appendError("-7", "row")
                End If
            Else
                invoiceKey = db.GetParameterValue("@oIdentity")
                ' projectRollup runs on the key just read from @oIdentity, before any Avalara
                ' call.
                projectRollup(invoiceKey)

                If (AvalaraEnabled <> 0) Then
                    Dim request2 As RemoteObjectRequest
                    ' The tax calculation gets a RemoteObjectRequest built from the original
                    ' request, with invoiceKey, newTransaction and deleteInvoice added.
                    request2 = New RemoteObjectRequest(request)
                    request2.addParam("invoiceKey", invoiceKey)
                    request2.addParam("newTransaction", True)
                    request2.addParam("deleteInvoice", True)

                    calculateTaxesAvalara(request2)
                End If
            End If


            ' This lookup also runs after a failed insert. invoiceKey then keeps its default of 0,
            ' so sptInvoiceGet is called with 0 and the response key is 0 next to the appended
            ' error codes.
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoiceKey)
            Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
            Dim invoiceNumber As String = ""
            Dim encodedInvoiceNumber As String = ""
            Dim clientID As String = ""
            ' Logging and the RTN notification happen only when sptInvoiceGet returns a row.
            If db.Populated Then
                invoiceNumber = OverrideNull(dr.Item("InvoiceNumber"), "")
                clientID = OverrideNull(dr.Item("ClientID"), "")
                ' An invoiceNumber of "1042" yields "Invoice 1042 was inserted"; an empty number
                ' yields "Invoice was inserted".
                If invoiceNumber.Length > 0 Then encodedInvoiceNumber = "Invoice " & invoiceNumber & " was inserted" Else encodedInvoiceNumber = "Invoice was inserted"
                LogEvent(companyKey, userKey, "Client Invoice", invoiceKey, ACTION_INSERTED, projectKey, encodedInvoiceNumber, invoiceNumber, clientID, 0)
                clientInvoiceUpdatedRTN(invoiceKey)
            End If
            data.Add("key", invoiceKey)
            Return setResponse()
        End Function

    End Class

End Namespace
