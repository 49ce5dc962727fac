' Builds the data package a client needs before adding a purchasing payment. After request setup
' and a rights check, packageSetup is asked to gather entity settings, preferences, session values
' and lookup lists into data. Only after that call does the method read data("init"), first to
' build a default new payment and then to load each list named in the "lists" parameter through
' spInitLoad. Recent payments are attached last, and setResponse returns the whole package.
Imports System.IO.Compression
Imports System.Security.Cryptography

Imports WJAPP.Framework

Imports WJAPP

Imports GALTEVIO.Framework

Imports WJFramework

Namespace WJAPP.Modules.Purchasing
Partial Public Class Payment
  Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "Public Functions"

    ''' <summary>
    ''' Leaves early with the response from initRequest or setResponseAccessDenied. Otherwise it
    ''' returns setResponse() once data holds newPayment, lists and recentPayments.
    ''' </summary>
    Public Function loadPaymentAdd(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' A user without purch_editpayment gets the access-denied response before anything is
        ' loaded or added to data.
        If Not hasRight("purch_editpayment") Then
            Return setResponseAccessDenied()
        End If
        'Load any lists, all entities
        Dim entities As String = "adminUserSettings,billingpayments,gl_currencyrates,addCompanies,cm_editacctinfo"
        Dim prefList As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
        prefList += ",UseOffice,RequireOffice,UseDepartment,RequireDepartment,CCProcessor"
        prefList += ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,DefaultGLCCurrencyID,CheckMethodKey,CheckMethod,RestrictToGLCompany"
        prefList += ",RequireGLAccounts,UseMedia,MultiCurrency,CurrencyID,UseBillingTitles,DefaultCashAccountKey,DefaultCashAccountNumber,DefaultCashAccountName"
        ' prefList keeps its trailing comma and is passed as is to packageSetup.
        prefList += ",DefaultExpenseAccountKey,DefaultExpenseAccountNumber,DefaultExpenseAccountName,UnappliedPaymentAccountName,UnappliedPaymentAccountNumber,UnappliedPaymentAccountKey,"
        Dim fieldList As String = ""
        Dim sessionName As String = "paymentAddSession"
        Dim lookuplists As String = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"

        ' The later reads of data("init")("prefs") and
        ' data("init")("session")("paymentAddSession") expect this call to have filled those
        ' entries, so it must run before defaultPayment is built.
        packageSetup(data, fieldList, entities, prefList, sessionName, lookuplists)

        Dim billingCodes As String = ""

        ' A blank or missing recentPaymentKeys parameter becomes "0", which getPaymentRptList
        ' receives at the end.
        Dim recentPaymentKeys As String = u.OverrideBlank(parms.Item("recentPaymentKeys"), "0")

        Dim defaultPayment As New com.TheSilentGroup.Fluorine.ASObject
        defaultPayment = New com.TheSilentGroup.Fluorine.ASObject
        ' CDate of the short date string drops the time of day, so both dates default to today at
        ' midnight.
        defaultPayment("PaymentDate") = CDate(Now.ToShortDateString)
        defaultPayment("PostingDate") = CDate(Now.ToShortDateString)
        defaultPayment("PaymentAmount") = 0
        defaultPayment("OriginalAmount") = 0
        defaultPayment("OriginalOpen") = 0
        defaultPayment("AddMorePayments") = 0
        defaultPayment("VendorKey") = 0
        defaultPayment("VendorName") = ""
        defaultPayment("VendorID") = ""
        ' Keys fall back to 0 when the preference is blank. Numbers and names use OverrideBlank's
        ' one-argument fallback.
        defaultPayment("CashAccountKey") = u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0)
        defaultPayment("CashAccountNumber") = u.OverrideBlank(data("init")("prefs")("DefaultCashAccountNumber"))
        defaultPayment("CashAccountName") = u.OverrideBlank(data("init")("prefs")("DefaultCashAccountName"))
        defaultPayment("UnappliedPaymentAccountKey") = u.OverrideBlank(data("init")("prefs")("UnappliedPaymentAccountKey"), 0)
        defaultPayment("UnappliedPaymentAccountNumber") = u.OverrideBlank(data("init")("prefs")("UnappliedPaymentAccountNumber"))
        defaultPayment("UnappliedPaymentAccountName") = u.OverrideBlank(data("init")("prefs")("UnappliedPaymentAccountName"))
        ' PostOnSave comes from the paymentAddSession session entry and defaults to 0.
        defaultPayment("PostOnSave") = u.OverrideBlank(data("init")("session")("paymentAddSession")("PostOnSave"), 0)
        ' The class fields are set only when UseClass is 1. Otherwise ClassKey, ClassID and
        ' ClassName are simply absent from the default payment.
        If u.OverrideBlank(data("init")("prefs")("UseClass"), 0) = 1 Then
            defaultPayment("ClassKey") = u.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0)
            defaultPayment("ClassID") = u.OverrideBlank(data("init")("prefs")("DefaultClassID"))
            defaultPayment("ClassName") = u.OverrideBlank(data("init")("prefs")("DefaultClassName"))
        End If
        defaultPayment("GLCExchangeRate") = 1
        defaultPayment("CashGLCExchangeRate") = 1
        ' GL company defaults are copied only when UseGLCompany is 1 and DefaultGLCompanyKey is
        ' above 0. For example, UseGLCompany 1 with a key of 0 leaves all four GL company fields
        ' unset.
        If u.OverrideBlank(data("init")("prefs")("UseGLCompany"), 0) = 1 Then
            If u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0) > 0 Then
                defaultPayment("GLCompanyKey") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0)
                defaultPayment("GLCompanyID") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyID"))
                defaultPayment("GLCompanyName") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyName"))
                defaultPayment("GLCCurrencyID") = u.OverrideBlank(data("init")("prefs")("DefaultGLCCurrencyID"))
            End If
        End If
        ' Cash currency takes the default cash account's CurrencyID only when MultiCurrency is 1,
        ' the account key is above 0 and the row's CurrencyID is non-blank. All other branches set
        ' DBNull with rate 1. If GetAccountRow returns Nothing, no cash currency fields are set at
        ' all.
        If u.OverrideBlank(data("init")("prefs")("MultiCurrency"), 0) = 1 Then
            If u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0) > 0 Then

                Dim accountRow As DataRow = f.GetAccountRow(u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0))
                If Not accountRow Is Nothing Then
                    If u.OverrideBlank(accountRow("CurrencyID"), "").Length > 0 Then
                        defaultPayment("CashCurrencyID") = accountRow("CurrencyID")
                        defaultPayment("CashCurrencyDescription") = ""
                        defaultPayment("CashExchangeRate") = 1
                    Else
                        defaultPayment("CashCurrencyID") = DBNull.Value
                        defaultPayment("CashCurrencyDescription") = ""
                        defaultPayment("CashExchangeRate") = 1
                    End If
                End If
            Else
                defaultPayment("CashCurrencyID") = DBNull.Value
                defaultPayment("CashCurrencyDescription") = ""
                defaultPayment("CashExchangeRate") = 1
            End If
        Else
            defaultPayment("CashCurrencyID") = DBNull.Value
            defaultPayment("CashCurrencyDescription") = ""
            defaultPayment("CashExchangeRate") = 1
        End If

        ' The payment's own currency always starts as DBNull with rate 1, whatever MultiCurrency
        ' says.
        defaultPayment("CurrencyID") = DBNull.Value
        defaultPayment("CurrencyDescription") = ""
        defaultPayment("ExchangeRate") = 1
        defaultPayment("DefaultExpenseAccountKey") = u.OverrideBlank(data("init")("prefs")("DefaultExpenseAccountKey"), 0)
        defaultPayment("DefaultExpenseAccountNumber") = u.OverrideBlank(data("init")("prefs")("DefaultExpenseAccountNumber"))
        defaultPayment("DefaultExpenseAccountName") = u.OverrideBlank(data("init")("prefs")("DefaultExpenseAccountName"))

        data.Add("newPayment", defaultPayment)

        data.Add("lists", New com.TheSilentGroup.Fluorine.ASObject)

        ' The lists parameter is pipe-delimited, so "A|B" gives two spInitLoad calls. Each call
        ' passes the CheckTime_A or CheckTime_B parameter as @CheckTime.
        Dim listArray() As String = parms("lists").ToString.Split("|"c)
        Dim i As Integer
        Dim listName As String
        For i = 0 To listArray.Length - 1
            listName = listArray(i)
            ' Parameters are cleared on each pass so the previous list's values do not carry into
            ' the next stored procedure call.
            d.RemoveParameters()
            d.AddParameter("@List", listName)
            d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms.Item("CheckTime_" & listArray(i)))))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            dt = d.ExecuteDataTable("spInitLoad")
            ' A list whose call returns no populated result is left out of data("lists").
            If d.Populated Then
                ' Only tCurrencyCompany is turned into a lookup list, built from its Description
                ' and CurrencyID columns. Every other list is added as the raw DataTable.
                If listName = "tCurrencyCompany" Then
                    data("lists").Add(listName, WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
                Else
                    data("lists").Add(listName, dt)
                End If

            End If
        Next

        'pick up recent payments
        data("recentPayments") = getPaymentRptList(recentPaymentKeys)

        Return setResponse()

    End Function

#End Region

End Class
End Namespace
