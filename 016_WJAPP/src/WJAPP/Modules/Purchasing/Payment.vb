' Serves the client's purchasing payment and check-printing screens. Each public request method
' first calls initRequest and returns its response when that fails, most then check a right, and
' each builds its reply by adding tables and values to data before returning setResponse. The
' shared d object carries query parameters from one call to the next, so every query is preceded
' by RemoveParameters. Cash account details come from the private getCashAccountInfo, which
' loadModule and getACHSettings both use.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
    Partial Public Class Payment : Inherits RemoteObjectHandler : Implements IValidation

#Region "DBSession, JsonSerializer, session settings and date format"
        Private s As New DBSession
        ' The spTodayPurchasingOpenItems list of checks waiting to print (PurchasingToday's OpenItemQuery.PrintChecks).
        Private Enum ListEnum
            checkingCashAsset = 1
        End Enum
        Private jsonSer As New WJsonSerializer

        ''' <summary>
        ''' msSession, msRights and msPrefs are the arguments handed to packageSetup when loadModule
        ''' first runs; msPrefs is a comma-separated list of preference names.
        ''' </summary>
        Dim msSession As String = ""
        Dim msRights As String = "adminUserSettings"
        Dim msPrefs As String = "MultiCurrency,RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria"
        Dim msCachedToken As String = ""
        Dim timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ"


#End Region

#Region "Existing Temporary Methods"
        ''' <summary>
        ''' Wraps the payment key in an ASObject under "paymentKey" and passes it to
        ''' u.realTimeNotification with the event name "paymentUpdated", scoped to the current
        ''' company and user.
        ''' </summary>
        Private Sub paymentUpdatedRTN(ByVal paymentKey As Long)
            Dim paymentUpdatedNotification As ASObject = New ASObject
            paymentUpdatedNotification("paymentKey") = paymentKey
            u.realTimeNotification(companyKey, loggedUserKey, "paymentUpdated", paymentUpdatedNotification)
        End Sub

#End Region


        ''' <summary>
        ''' Reports whether the user holds the print-checks and use-credit-card rights, under the
        ''' keys printChecks and useCreditCard; no data is read.
        ''' </summary>
        Public Function getModeRights(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response

            data.Add("printChecks", hasRight("purch_printchecks"))
            data.Add("useCreditCard", hasRight("purch_usecreditcard"))

            Return setResponse()
        End Function

        Public Function loadModule(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("purch_printchecks") Then Return setResponseAccessDenied()
            ' packageSetup runs only when loaded("loaded") is false, so repeat loads skip the
            ' session, rights and preference setup.
            If Not loaded("loaded") Then
                packageSetup(data, msSession, msRights, msPrefs, "printCheck")
            End If

            d.RemoveParameters()

            d.AddParameter("@companyKey", companyKey)

            Dim sql As String = "select t.CurrencyID , c.Description"
            sql &= " from tPreference t"
            sql &= " inner join tCurrency c (nolock) on c.CurrencyID = t.CurrencyID "
            sql &= " where t.CompanyKey = @companyKey"

            ' The home currency table is kept in its own variable because it is used again below,
            ' to append the home currency to the currency list.
            Dim homeCurrencyDT As DataTable = d.ExecuteDataTable(CommandType.Text, sql)

            addTable(homeCurrencyDT, "HomeCurrency")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)

            addTable(d.ExecuteDataTable("sptCheckFormatGetList"), "checkFormats")

            sql = "Select * from tGLAccountMultiCompanyPayments (nolock) where CompanyKey = " & companyKey.ToString

            d.RemoveParameters()
            addTable(d.ExecuteDataTable(CommandType.Text, sql), "multiCompanyGLAccounts")

            d.RemoveParameters()
            d.AddParameter("@ListEnum", ListEnum.checkingCashAsset)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CountOnly", 0)
            dt = d.ExecuteDataTable("spTodayPurchasingOpenItems")

            ' Only the first row's GLAccountKey is used to look up the cash account; when the
            ' procedure returns nothing, no cashAccount entry is added.
            If d.Populated Then

                Dim glAccountKey As Long = OverrideBlank(dt.Rows(0)("GLAccountKey"))

                Dim checkingCashAvailable As ASObject = getCashAccountInfo(glAccountKey)

                data.Add("cashAccount", checkingCashAvailable)
            End If

            Dim session As New AppSession("user", userKey)
            Dim userPrintCheckSettings As ASObject = session.getSettings(userKey, "printCheck")

            ' Reads the nested printCheck.showVisa user setting and converts it to Short.
            ' vCardCompanies is sent only when that value is exactly 1.
            Dim showVisaSetting As Short = CType(userPrintCheckSettings("printCheck")("showVisa"), Short)

            If OverrideBlank(showVisaSetting, 0) = 1 Then
                data.Add("vCardCompanies", getVCardCompanies())
            End If

            ' Creates the lists container here so the currency lookup below can be added into it.
            data.Add("lists", New ASObject)

            d.RemoveParameters()
            d.AddParameter("@List", "tCurrencyCompany")
            ' CheckTime_tCurrencyCompany comes from the request and is passed through DBValue
            ' after OverrideBlank.
            d.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_tCurrencyCompany"))))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)

            dt = d.ExecuteDataTable("spInitLoad")

            If d.Populated Then
                If homeCurrencyDT.Rows.Count > 0 Then
                    ' Rows.Add places values by position, so the first two columns of the
                    ' spInitLoad table must be the currency ID and the description, in that order.
                    dt.Rows.Add(homeCurrencyDT.Rows(0)("CurrencyID"), homeCurrencyDT.Rows(0)("Description"))
                End If

                ' The lookup list uses Description for the label and CurrencyID for the value.
                data("lists").Add("tCurrencyCompany", LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ActiveOnly", 0)
            data.Add("paymentTypes", d.ExecuteDataTable("sptPaymentTypeGetList"))

            Return setResponse()
        End Function

        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            ' Access is checked against the specific tPayment record and the purch_editpayment
            ' right before anything is read.
            If Not checkAccess("tPayment", parms("PaymentKey"), "purch_editpayment") Then Return setResponseAccessDenied()

            d.RemoveParameters()
            ' A blank PaymentKey becomes 0.
            d.AddParameter("@PaymentKey", OverrideBlank(parms("PaymentKey"), 0))
            Dim paymentDT As DataTable = d.ExecuteDataTable("sptPaymentGet")
            addTable(paymentDT, "table")

            Return setResponse()
        End Function

        Public Function getAccountCheckPrintList(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            If Not hasRight("purch_printchecks") Then Return setResponseAccessDenied()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@CashAccountKey", OverrideBlank(parms("GLAccountKey"), 0))
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
            ' A blank CCEmail is first overridden by the one-argument OverrideBlank, and that
            ' result is then replaced by 0 if it is still blank.
            d.AddParameter("@CCEmail", OverrideBlank(OverrideBlank(parms("CCEmail")), 0))

            addTable(d.ExecuteDataTable("sptPaymentGetPrintList"), "payments")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' Unlike the print list query, GLCompanyKey here goes through DBValue rather than
            ' defaulting to 0. This query and the next method's query run the same procedure with
            ' the same parameters.
            d.AddParameter("@GLCompanyKey", DBValue(parms("GLCompanyKey")))

            addTable(d.ExecuteDataTable("sptPaymentGetBatchTransationsList"), "transactions")

            Return setResponse()
        End Function

        Public Function getBatchTransactions(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            If Not hasRight("purch_printchecks") Then Return setResponseAccessDenied()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", DBValue(parms("GLCompanyKey")))

            addTable(d.ExecuteDataTable("sptPaymentGetBatchTransationsList"), "transactions")

            Return setResponse()
        End Function

        Public Function getACHSettings(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response

            ' packageSetup is called only to load the DefaultCashAccountKey preference into
            ' data("init")("prefs").
            packageSetup(data, "", "", "DefaultCashAccountKey")

            Dim glAccountKey As Long

            ' A positive glAccountKey from the request wins. For example, if it is blank or 0, the
            ' key falls back to DefaultCashAccountKey, and if that is blank as well, the key is 0.
            If OverrideBlank(parms("glAccountKey"), 0) > 0 Then
                glAccountKey = OverrideBlank(parms("glAccountKey"), 0)
            Else
                glAccountKey = OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0)
            End If

            Dim cashAvailable As ASObject = getCashAccountInfo(glAccountKey)

            data.Add("cashAccount", cashAvailable)

            Return setResponse()
        End Function


        ''' <summary>
        ''' Returns the sptGLAccountGetForPayment row as an ASObject. When no row comes back, it
        ''' returns an empty ASObject, so callers always get an object to add.
        ''' </summary>
        Private Function getCashAccountInfo(ByVal glAccountKey As Long) As ASObject
            Dim cashAvailable As New ASObject
            Dim sql As String = ""

            d.RemoveParameters()
            d.AddParameter("@GLAccountKey", glAccountKey)

            Dim dr As DataRow = d.ExecuteDataRow("sptGLAccountGetForPayment")

            If d.Populated Then
                cashAvailable = getASObjectFromDataRow(dr)

            End If

            Return cashAvailable
        End Function

        Public Function loadMultiCompanyPayments(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response

            ' The same multi-company GL account query that loadModule runs, exposed on its own so
            ' the client can refresh just that table.
            Dim sql As String = "Select * from tGLAccountMultiCompanyPayments (nolock) where CompanyKey = " & companyKey.ToString

            d.RemoveParameters()
            addTable(d.ExecuteDataTable(CommandType.Text, sql), "multiCompanyGLAccounts")

            Return setResponse()
        End Function
    End Class
End Namespace
