' Serves remote requests for a credit card charge voucher screen: the full screen load, smaller
' refreshes of the header, payments, summary and project, and a reload when the buyer changes.
' Every request method calls initRequest first and returns its response unchanged if that fails.
' Each then runs stored procedures through the shared d helper and puts results into the shared
' data object before setResponse. The card number and CCV are masked unless the caller both asks
' for admin mode and passes the adminUserSettings access check. The loadBottomSummary overload
' that takes a key builds the totals that getData, getHeaderData and the request overload all
' reuse.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Net.Mail
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Modules.System
Imports WJAPP.Modules.System.Users
Imports WJAPP.Framework.UserAccess

Namespace WJAPP.Modules.Purchasing

    Partial Public Class CreditCard
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Builds the whole screen payload for one voucher: header, detail lines, payments,
        ''' prepayments, selectable cards, user, attachments, lookup lists, summary and counts.
        ''' </summary>
        Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            ' The caller needs either the use or the view task on this voucher; without one,
            ' nothing is loaded.
            If Not checkAccess("tVoucher", OverrideBlank(parms("VoucherKey"), 0, ""), "purch_usecreditcard,purch_viewcreditcard", True, False, False, "") Then Return setResponseAccessDenied

            Dim packages As String = ""
            Dim tasks As String = "purch_usecreditcard,purch_approvecreditcardcharge,purch_addothercreditcardcharge,adminUserSettings,accteditanytime,gl_currencyrates,gl_postcreditcard,gl_unpost,adminsetup_GLSettings,menu_todayAccounting,purch_viewcreditcard"
            Dim settings As String = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLAccounts,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment"
            settings &= ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment"
            settings &= ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName"
            settings &= ",DefaultExpenseAccountNumber,DefaultExpenseAccountName,DefaultExpenseAccountKey"
            settings &= ",DefaultClassKey,DefaultClassID,DefaultClassName"
            settings &= ",UseExpenseTypeClassOnVoucher,Customizations"
            ' Package setup and WebDAV initialisation run only while the client has not set its
            ' loaded flag, so repeat loads skip them.
            If Not loaded("loaded") Then packageSetup(data, packages, tasks, settings, "CCCEdit", "") : GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)

            Dim dv As DataView
            Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
            ' A client-supplied isAdmin flag alone unmasks nothing; the server-side
            ' adminUserSettings check must also pass.
            Dim isAdmin As Boolean = OverrideBlank(parms("isAdmin"), False, "") AndAlso checkAccess("tVoucher", voucherKey, "adminUserSettings", True, False, False, "")

            Dim boughtByKey As Long
            Dim apAccountKey As Long

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            ' header is Nothing when the procedure returns no row, and every later use of it
            ' checks for that.
            Dim header As com.TheSilentGroup.Fluorine.ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptVoucherGet"), False)

            If header IsNot Nothing Then
                If Not isAdmin Then
                    ' Masking is done before the header is added to data, so unmasked values are
                    ' not sent to non-admin callers.
                    header("CCNumber") = maskCCData(OverrideBlank(header("CCNumber")), 4)
                    header("CCV") = maskCCData(OverrideBlank(header("CCV")), 0)
                End If
            End If

            data.Add("header", header)

            ' These three calls reuse the @VoucherKey parameter set above, so the parameters must
            ' not be cleared between them.
            addTable(d.ExecuteDataTable("sptVoucherDetailGetList"), "lines", "")
            addTable(d.ExecuteDataTable("sptVoucherCCGetList"), "vouchers", "")

            addTable(d.ExecuteDataTable("sptVoucherGetPayments"), "payments", "")

            ' The prepayment query also takes @Restrict, so the parameters are rebuilt first.
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            d.AddParameter("@Restrict", 1, 0, 0)
            addTable(d.ExecuteDataTable("sptVoucherGetPrePayments"), "prepayments", "")

            ' When there is no header, the card list is built for the current user and
            ' apAccountKey stays 0.
            boughtByKey = 0
            apAccountKey = 0

            If header IsNot Nothing Then
                boughtByKey = OverrideBlank(header("BoughtByKey"), 0, "")
                apAccountKey = OverrideBlank(header("APAccountKey"), 0, "")
            Else
                boughtByKey = userKey
            End If

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@BoughtByKey", boughtByKey, 0, 0)
            d.AddParameter("@Active", 1, 0, 0)
            d.AddParameter("@GLAccountKey", apAccountKey, 0, 0)
            ' The list is limited to active cards for the buyer and to the voucher's current AP
            ' account.
            dv = d.ExecuteDataView("sptGLAccountGetUserCCList")
            addTable(dv.ToTable, "creditCards", "")

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("sptUserGet"), "user", "")

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            addTable(d.ExecuteDataTable("sptVoucherGetAttachments"), "attachments", "")

            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", apAccountKey, 0, 0)
            ' This uses the same apAccountKey, so a voucher with no header is queried with 0.
            addTable(d.ExecuteDataTable("sptGLAccountGetGLCompanyList"), "restrictGLCompany", "")

            ' The lists key is always present, even when no lists were requested.
            data.Add("lists", New com.TheSilentGroup.Fluorine.ASObject)
            If parms("lists") IsNot Nothing Then
                Dim s As String = parms("lists").ToString()
                ' A pipe-separated value such as "tCurrencyCompany|tOffice" gives two passes,
                ' which read CheckTime_tCurrencyCompany and CheckTime_tOffice.
                Dim ss() As String = s.Split("|")

                For i = 0 To ss.Length - 1
                    Dim l As String = ss(i)

                    d.RemoveParameters(False)

                    d.AddParameter("@List", l, 0, 0)
                    d.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" + ss(i)))), 0, 0)

                    d.AddParameter("@CompanyKey", companyKey, 0, 0)
                    d.AddParameter("@UserKey", userKey, 0, 0)

                    dt = d.ExecuteDataTable("spInitLoad")
                    ' A list is added only when the query populated a table. Otherwise it is left
                    ' out of the response.
                    If d.Populated Then
                        If ss(i) = "tCurrencyCompany" Then
                            ' The currency list is sent as a packaged lookup list rather than as
                            ' the raw table.
                            data("lists").Add(ss(i), LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
                        Else
                            data("lists").Add(ss(i), dt)
                        End If
                    End If

                Next
            End If

            ' loadBottomSummary clears and sets its own parameters, so it can run after the list
            ' loop.
            data.Add("summary", loadBottomSummary(OverrideBlank(parms("VoucherKey"), 0, "")))

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)

            data.Add("counts", d.ExecuteASObject("sptVoucherGetOpenCounts"))

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Entity1", "tCompany", 0, 0)
            d.AddParameter("@Entity2", "tOffice", 0, 0)
            addTable(d.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess", "")

            Dim invoiceNumber As String = ""
            If header IsNot Nothing Then
                ' A blank invoice number is logged as "Credit Card Charge". History is written
                ' only when a header was found.
                invoiceNumber = OverrideBlank(header("InvoiceNumber"), "Credit Card Charge")
                logAppHistory(companyKey, userKey, "Purchasing", "purchasing.creditcards.edit", OverrideBlank(parms("VoucherKey"), 0, ""), invoiceNumber, "", "i-purchasing", False, "")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Request wrapper that returns just the summary for the VoucherKey parameter.
        ''' </summary>
        Public Function loadBottomSummary(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim key As Long

            key = OverrideBlank(parms("VoucherKey"), 0, "")

            data.Add("summary", loadBottomSummary(key))

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sums the unapplied credits and unapplied prepayments for the voucher's vendor, GL
        ''' company and currency, and adds them to the applied-amount row. For example, rows with
        ''' Applied 0 and unapplied amounts 12.50 and 7.25, plus a row with Applied 1 and 100, give
        ''' 19.75.
        ''' </summary>
        Public Function loadBottomSummary(ByVal voucherKey As Long) As com.TheSilentGroup.Fluorine.ASObject
            Dim objTotals As New com.TheSilentGroup.Fluorine.ASObject
            Dim dr As DataRow

            Dim vendorKey As Long
            Dim glCompanyKey As Long
            Dim currencyID As String
            Dim creditInvoice As Integer
            Dim taxAmount As Double
            Dim creditUnappliedAmount As Double = 0
            Dim prepaymentUnappliedAmount As Double = 0

            ' If any step throws, the exception is discarded and objTotals is returned as far as
            ' it was built. Callers may then get a result without the two unapplied keys.
            Try
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", voucherKey, 0, 0)
                dr = d.ExecuteDataRow("sptVoucherGetAppliedAmounts")

                objTotals = u.getASObjectFromDataRow(dr, False)
                vendorKey = OverrideBlank(objTotals("VendorKey"), 0, "")
                glCompanyKey = OverrideBlank(objTotals("GLCompanyKey"), 0, "")
                currencyID = OverrideBlank(objTotals("CurrencyID"), "")
                ' CreditInvoice is passed as @Side, so the credit list matches the voucher's side.
                creditInvoice = OverrideBlank(objTotals("CreditInvoice"), 0, "")
                taxAmount = OverrideBlank(objTotals("SalesTaxAmount"), 0, "", 2)

                d.RemoveParameters(False)
                d.AddParameter("@VendorKey", vendorKey, 0, 0)
                d.AddParameter("@VoucherKey", voucherKey, 0, 0)
                d.AddParameter("@Side", creditInvoice, 0, 0)
                d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                d.AddParameter("@AppliedOnly", 0, 0, 0)
                d.AddParameter("@CurrencyID", currencyID, 0, 0)
                Dim dv = d.ExecuteDataView("sptVoucherCreditGetList")
                For Each drv In dv
                    'only show unapplied credits
                    If OverrideNull(drv("Applied"), 0) = 0 Then
                        creditUnappliedAmount += OverrideNull(drv("UnappliedAmount"), 0, 2)
                    End If
                Next

                ' Rounding happens once after summing, which keeps the total at two decimals.
                creditUnappliedAmount = u.Round(creditUnappliedAmount, 2)

                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", voucherKey, 0, 0)
                d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                d.AddParameter("@VendorKey", vendorKey, 0, 0)
                d.AddParameter("@CurrencyID", currencyID, 0, 0)
                ' The same vendor, GL company and currency filters as the credit query select the
                ' vendor's prepayments.
                dv = d.ExecuteDataView("sptVoucherGetPrepaymentsForVendor")
                For Each drv In dv
                    'only show unapplied prepayments
                    If OverrideNull(drv("Applied"), 0) = 0 Then
                        prepaymentUnappliedAmount += OverrideNull(drv("UnappliedAmount"), 0, 2)
                    End If
                Next
                prepaymentUnappliedAmount = u.Round(prepaymentUnappliedAmount, 2)


                objTotals("UnappliedCreditAmount") = creditUnappliedAmount
                objTotals("UnappliedPrepaymentAmount") = prepaymentUnappliedAmount
            Catch ex As Exception

            End Try

            Return objTotals
        End Function

        ''' <summary>
        ''' Refreshes only the payments table for the voucher.
        ''' </summary>
        Public Function getPayments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim key As Long

            key = OverrideBlank(parms("VoucherKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", key, 0, 0)
            addTable(d.ExecuteDataTable("sptVoucherGetPayments"), "payments", "")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Uses the same access and masking rules as getData, but returns the voucher under the
        ''' voucher key and includes a fresh summary.
        ''' </summary>
        Public Function getHeaderData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim key As Long

            key = OverrideBlank(parms("VoucherKey"), 0, "")
            If Not checkAccess("tVoucher", key, "purch_usecreditcard,purch_viewcreditcard", True, False, False, "") Then Return setResponseAccessDenied
            Dim isAdmin As Boolean = OverrideBlank(parms("isAdmin"), False, "") AndAlso checkAccess("tVoucher", key, "adminUserSettings", True, False, False, "")

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", key, 0, 0)
            Dim voucher As com.TheSilentGroup.Fluorine.ASObject = d.ExecuteASObject("sptVoucherGet")

            If voucher IsNot Nothing Then
                If Not isAdmin Then
                    voucher("CCNumber") = maskCCData(OverrideBlank(voucher("CCNumber")), 4)
                    voucher("CCV") = maskCCData(OverrideBlank(voucher("CCV")), 0)
                End If

            End If

            data.Add("voucher", voucher)

            data.Add("summary", loadBottomSummary(OverrideBlank(parms("VoucherKey"), 0, "")))

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the minimal project row for ProjectKey; this parameter is added with an explicit
        ''' SqlDbType.Int.
        ''' </summary>
        Public Function getProject(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim key As Long

            key = OverrideBlank(parms("ProjectKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, key)
            dt = d.ExecuteDataTable("sptProjectGetMinimal")

            addTable(dt, "project", "")
            Return setResponse()
        End Function

        Public Function headerChangeBoughtBy(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim key As Long
            key = OverrideBlank(parms("BoughtByKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@BoughtByKey", key, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetUserCCList")
            data.Add("creditCards", dt)

            d.RemoveParameters(False)
            ' @UserKey is now the selected buyer, so the returned user row is the buyer's, not the
            ' caller's.
            d.AddParameter("@UserKey", key, 0, 0)
            addTable(d.ExecuteDataTable("sptUserGet"), "user", "")

            Return setResponse()
        End Function

    End Class

End Namespace
