' Server-side remote handlers for a purchasing dashboard. They check rights, total the unpaid
' vendor invoices and credit-card charges in converted currency, count and list open items,
' generate recurring transactions, and mass-submit or approve purchase orders with email notices.
' Every public handler starts with initRequest and ends with setResponse, putting results into the
' shared data object and errors through appendError. The open-item count and list handlers pass an
' OpenItemQuery value to one stored procedure and switch between a count and rows with @CountOnly.
' The two amount-to-pay handlers expect a currencyRates array of CurrencyID and ExchangeRate rows
' in the request.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Purchasing
    Public Class PurchasingToday : Inherits GALTEVIO.Framework.RemoteObjectHandler
        Private s As DBSession = New DBSession

        Private Enum OpenItemQuery
            PrintChecks = 1
            CCNotSent
            CCNotViewed
            WaitingToSend
            WaitingForApproval
            WaitingToCreateVendorInvoices
            OpenItemsOrders
            OpenRequestsForQuotes
            UnapprovedOrders
            RejectedInvoices
            ScheduledInvoices
            UnsubmittedOrders
            ScheduledTransactions
        End Enum

        ''' <summary>
        ''' Returns access denied unless the user has at least one of the listed rights. On first
        ''' load it also packages the client setup and the user's rights. On every call it adds the
        ''' report views, the latest currency rates and whether the credit card connector link is
        ''' shown.
        ''' </summary>
        Public Function loadToday(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager

            ' The rights are combined with Or, so any single one of them is enough to open the
            ' screen.
            If Not (hasRight("menu_todayPurchasing", True) _
                    Or hasRight("purch_editpayment", True) _
                    Or hasRight("quote_edit", True) _
                    Or hasRight("purch_editvoucher", True) _
                    Or hasRight("purch_editpo", True) _
                    Or hasRight("purch_viewpo", True) _
                    Or hasRight("purch_usecreditcard", True) _
                    Or hasRight("purch_usecreditcardconnect", True) _
                    Or hasRight("purch_printchecks", True) _
                    Or hasRight("prjMiscExpense", True) _
                    Or hasRight("cm_viewvendorlist", True)) Then
                Return setResponseAccessDenied()
            End If

            ' The packaging block runs only when loaded("loaded") is False. Later refreshes skip
            ' it and reload only the data below.
            If Not loaded("loaded") Then
                Dim clientVars As String =
                        "w_zipcode,w_citycode,w_unittype,w_location,purchasingTodaySection"
                Dim clientScripts As String =
                        "cm_editacctinfo,adminUserSettings,quote_edit,purch_editpo,purch_viewpo,calUseCalendar,purch_editvoucher,purch_editpayment" &
                        ",purch_usecreditcardconnect,purch_usecreditcard,purch_printchecks,billingusetimesheet,cm_viewvendorlist,caladdmeetings,addCompanies"
                Dim clientListeners As String =
                        "RestrictToGLCompany,ShowServicesOnGrid,ReqServiceOnTime,ReqProjectOnTime,RequireCommentsOnTime,RequireUserTimeDetails,UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments,LoadNext50Conversations"
                Dim clientTopics As String = "myTasks|purchasingToday|payvouchers|printCheck"
                Dim restrictAccess As String = ""

                Dim rights As New Rights(userKey, False)

                ' When an aid is supplied, access is restricted to aid followed by "_options"; for
                ' example, aid "x" gives "x_options".
                If OverrideBlank(parms.Item("aid")).Length > 0 Then
                    restrictAccess = parms.Item("aid") & "_options"
                    If OverrideBlank(parms.Item("reportName")).Length > 0 Then
                        ' Log open report
                        f.logAppHistory(companyKey, userKey, "Reports", parms.Item("aid"), 0, parms.Item("reportName"), "", "i-reports", False, "")
                    End If
                End If

                packageSetup(data, clientVars, "", clientListeners, clientTopics, restrictAccess)

                data.Item("init")("rights") = rights.loadRights("", "all")

            End If

            ' Views are added on every call, not only on first load.
            data.Add("views", rm.views("children"))

            ' Passes -1 for the GL company and nulls for the currency and as-of date. The
            ' amount-to-pay handlers later read CurrencyID and ExchangeRate from a currencyRates
            ' array in their own request.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@GLCompanyKey", -1, 0, 0)
            db.AddParameter("@CurrencyID", DBNull.Value, 0, 0)
            db.AddParameter("@AsOfDate", DBNull.Value, 0, 0)
            data.Add("currencyRates", db.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies"))

            '======================= prevent open report link for users with zero GL accounts access ==========
            Dim _appsession As New GALTEVIO.Framework.AppSession("user", userKey)
            Dim user_options As ASObject = _appsession.getSettings(userKey, "creditCardConnector")
            ' ShowExpenseReportItems is read from the user's creditCardConnector settings in the
            ' same way as in loadCCConnectorCounts, so both procedures get the same filter value.
            Dim showExpenseReportItems As Short = user_options("creditCardConnector")("ShowExpenseReportItems")

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@ShowExpenseReportItems", showExpenseReportItems, 0, 0)

            ' The link flag comes from the procedure's return value, not from the returned table.
            ' Exactly 1 shows the link; any other value, including 0 or a negative code, hides it.
            dt = db.ExecuteDataTable("sptCCEntryGLAccountCount")

            If db.ReturnValue = 1 Then
                data("showCCConnLink") = True
            Else
                data("showCCConnLink") = False
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sums what is still owed on non-credit-card vendor invoices with Status 4 that are due by
        ''' the as-of date. Each amount is net of any early-payment discount still open and is
        ''' converted with the client-supplied currency rates.
        ''' </summary>
        Public Function loadVendorInvoicesAmountToPay(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim search As ASObject = CType(parms.Item("search"), ASObject)
            ' A missing AsOfDate defaults to today. The same date drives both the due-date filter
            ' and the discount cut-off in the query.
            Dim AsOfDate As DateTime = OverrideNull(search("AsOfDate"), Today)
            Dim UnpaidTotalAsOfDate As DateTime = OverrideNull(search("AsOfDate"), Today)
            ' RestrictToGLCompany, BilledToClient and PaidByClient come from the search object and
            ' count as on only when equal to 1. ExpenseReceipt is read from the top-level
            ' parameters instead.
            Dim useRestrictGL As Integer = OverrideBlank(search("RestrictToGLCompany"), 0, "")
            Dim epensereceipt As Long = OverrideBlank(parms("ExpenseReceipt"), 0, "")
            Dim billedtoclient As Long = OverrideBlank(search("BilledToClient"), 0, "")
            Dim paidbyclient As Long = OverrideBlank(search("PaidByClient"), 0, "")

            ' Each element is read as an object with CurrencyID and ExchangeRate entries.
            Dim currencyRates As Array = parms("currencyRates")
            Dim obj As ASObject
            Dim currencyRatesHt As New Hashtable

            Dim UnpaidTotal As Double = 0

            ' Builds a CurrencyID-to-rate lookup. A duplicate CurrencyID keeps its first rate, a
            ' missing rate becomes 1.0, and a missing CurrencyID is stored under an empty key.
            For Each obj In currencyRates
                If currencyRatesHt.ContainsKey(OverrideBlank(obj("CurrencyID"), "")) = False Then
                    currencyRatesHt.Add(OverrideBlank(obj("CurrencyID"), ""), OverrideBlank(obj("ExchangeRate"), 1.0, "", 7))
                End If
            Next

            Dim ddv As DataView
            Dim Query As String
            ' DISTINCT is needed because the left join to tUserGLCompanyAccess can return one row
            ' per user with access to the voucher's GL company. Without it the same voucher would
            ' be summed several times.
            Query = "Select distinct vv.VoucherKey, vv.CurrencyID " & vbCrLf

            Query &= ", isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) as OpenAmount" & vbCrLf
            ' The discount applies only while InvoiceDate plus TermsDays is later than the as-of
            ' date. Example: with VoucherTotal 1000, AmountPaid 200, TermsPercent 2 and the window
            ' still open, DiscountAmount is ROUND(800 * 0.02, 2) = 16. Once the window has passed,
            ' it is 0.
            Query &= ", CASE WHEN DATEADD(dd, ISNULL(vv.TermsDays, 0), vv.InvoiceDate) > '" & CStr(UnpaidTotalAsOfDate) & "' then" & vbCrLf
            Query &= " ROUND( (ISNULL(vv.VoucherTotal, 0) - isnull(vv.AmountPaid,0) ) * (ISNULL(vv.TermsPercent, 0) / 100.0), 2) " & vbCrLf
            Query &= " else 0 end as DiscountAmount" & vbCrLf

            Query &= " from vVoucher vv" & vbCrLf
            Query &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey" & vbCrLf
            ' Base filter: vouchers of this company that are not on hold, still have a nonzero
            ' open balance, have Status 4 and are not credit card charges.
            Query &= " Where vv.CompanyKey = " & companyKey & vbCrLf
            Query &= " and ISNULL(vv.OnHold,0) = 0 " & vbCrLf
            Query &= " and (isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0)) <> 0" & vbCrLf
            Query &= " and vv.Status = 4 and vv.CreditCard = 0 " & vbCrLf

            ' ExpenseReceipt 1 switches to vouchers whose ExpenseReceipt is above 0. Any other
            ' value keeps only vouchers where it is 0, so the two sets never overlap.
            If epensereceipt = 1 Then
                Query &= " and vv.ExpenseReceipt > 0  " & vbCrLf
            Else
                Query &= " and vv.ExpenseReceipt = 0 " & vbCrLf
            End If

            ' Keeps only vouchers whose GL company has an access row for this user. With the flag
            ' off, the left join removes nothing.
            If useRestrictGL = 1 Then
                Query &= " AND gla.UserKey = " + userKey.ToString + vbCrLf
            End If

            ' Len on a DateTime value is always greater than zero, so the DueDate condition is
            ' always appended.
            If Len(AsOfDate) > 0 Then
                Query &= " and vv.DueDate <= '" & AsOfDate & "'" & vbCrLf
            End If


            ' Both client-billing filters share one IN subquery over voucher details and their
            ' purchase order lines. It is opened here when either flag is set, each flag then adds
            ' its own condition, and it is closed below, so these four blocks must stay in this
            ' order. With both flags set, a voucher qualifies only through a detail line that
            ' meets both conditions.
            If billedtoclient = 1 Or paidbyclient = 1 Then
                Query &= " and vv.VoucherKey in (select v.VoucherKey from tVoucher v (nolock)" & vbCrLf
                Query &= " inner join tVoucherDetail vd (nolock) on v.VoucherKey = vd.VoucherKey" & vbCrLf
                Query &= " left join tPurchaseOrderDetail pod (nolock) on vd.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey " & vbCrLf
                Query &= " where v.CompanyKey = " & companyKey & "  And v.Status = 4 " & vbCrLf
            End If

            ' Billed means either the voucher line or its purchase order line has an
            ' InvoiceLineKey above 0.
            If billedtoclient = 1 Then
                Query &= " and (ISNULL(vd.InvoiceLineKey,0) > 0  Or ISNULL(pod.InvoiceLineKey,0) > 0 ) " & vbCrLf
            End If

            If paidbyclient = 1 Then
                Query &= " and vd.DatePaidByClient is not null " & vbCrLf
            End If

            If billedtoclient = 1 Or paidbyclient = 1 Then
                Query &= " ) " & vbCrLf
            End If

            ddv = db.ExecuteDataView(CommandType.Text, Query)

            Dim CurrencyID As String = ""
            Dim OpenAmount As Double = 0
            Dim DiscountAmounts As Double = 0

            Dim ConvertRate As Double
            ' Each voucher's discount is taken off its open amount before conversion. Example:
            ' open 800, discount 16 and CurrencyID "EUR" at rate 1.1 add 784 * 1.1 = 862.4. A
            ' blank CurrencyID, or one missing from the lookup, adds 784 unconverted.
            For Each row As Object In ddv
                CurrencyID = OverrideNull(row("CurrencyID"), "")
                OpenAmount = OverrideNull(row("OpenAmount"), 0.0, 2)
                DiscountAmounts = OverrideNull(row("DiscountAmount"), 0.0, 2)

                OpenAmount -= DiscountAmounts

                If CurrencyID.Length = 0 Then
                    UnpaidTotal += OpenAmount
                Else
                    If currencyRatesHt.ContainsKey(CurrencyID) Then
                        ConvertRate = currencyRatesHt.Item(CurrencyID)
                        UnpaidTotal += OpenAmount * ConvertRate
                    Else
                        UnpaidTotal += OpenAmount
                    End If
                End If

            Next

            data.Add("UnpaidAmount", UnpaidTotal)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Computes the same kind of total for credit card charges (CreditCard = 1). It takes
        ''' OpenAmount and DiscountAmount directly from vVoucher and filters by InvoiceDate rather
        ''' than DueDate.
        ''' </summary>
        Public Function loadCreditCardsAmountToPay(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim search As ASObject = CType(parms.Item("search"), ASObject)
            ' AsOfDate is a String here, so a missing value becomes today's date as text and the
            ' Len check below always passes.
            Dim AsOfDate As String = OverrideNull(search("AsOfDate"), Today)
            Dim useRestrictGL As Integer = OverrideBlank(search("RestrictToGLCompany"), 0, "")

            Dim currencyRates As Array = parms("currencyRates")
            Dim obj As ASObject
            Dim currencyRatesHt As New Hashtable

            Dim UnpaidTotal As Double = 0

            For Each obj In currencyRates
                If currencyRatesHt.ContainsKey(OverrideBlank(obj("CurrencyID"), "")) = False Then
                    currencyRatesHt.Add(OverrideBlank(obj("CurrencyID"), ""), OverrideBlank(obj("ExchangeRate"), 1.0, "", 7))
                End If
            Next

            Dim ddv As DataView
            Dim Query As String
            Query = "Select distinct vv.VoucherKey, vv.CurrencyID, vv.VoucherTotal , vv.OpenAmount, vv.DiscountAmount " & vbCrLf

            Query &= " from vVoucher vv (nolock) " & vbCrLf
            Query &= " inner join tGLAccount gl (nolock) on vv.APAccountKey = gl.GLAccountKey " & vbCrLf
            Query &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey " & vbCrLf
            Query &= " Where vv.CompanyKey = " & companyKey & vbCrLf
            Query &= " and ISNULL(vv.OnHold,0) = 0 and vv.OpenAmount <> 0 and vv.Status = 4 and vv.CreditCard = 1 " & vbCrLf
            ' Unlike the vendor invoice total, the GL account check is always applied. A charge
            ' counts when its AP account is not restricted to GL companies, or when that account
            ' is linked to a GL company the user has access to.
            Query &= " And (isnull(gl.RestrictToGLCompany, 0) = 0 " & vbCrLf
            Query &= " Or gl.GLAccountKey In ( " & vbCrLf
            Query &= " Select glca.EntityKey From tGLCompanyAccess glca (nolock) " & vbCrLf
            Query &= " inner Join tUserGLCompanyAccess uglca (nolock) On glca.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
            Query &= " where glca.Entity = 'tGLAccount' And uglca.UserKey = " & userKey & "  )  ) " & vbCrLf

            If Len(AsOfDate) > 0 Then
                ' Single quotes in the date text are doubled so the SQL literal stays closed.
                Query &= " And InvoiceDate <= '" & AsOfDate.Replace("'", "''") & "'" & vbCrLf
            End If

            ddv = db.ExecuteDataView(CommandType.Text, Query)

            Dim CurrencyID As String = ""
            Dim OpenAmount As Double = 0
            Dim DiscountAmounts As Double = 0

            Dim ConvertRate As Double

            ' Discounting, conversion and the fallbacks for blank or unknown currencies work
            ' exactly as in loadVendorInvoicesAmountToPay.
            For Each row As Object In ddv
                CurrencyID = OverrideNull(row("CurrencyID"), "")
                OpenAmount = OverrideNull(row("OpenAmount"), 0.0, 2)
                DiscountAmounts = OverrideNull(row("DiscountAmount"), 0.0, 2)

                OpenAmount -= DiscountAmounts

                If CurrencyID.Length = 0 Then
                    UnpaidTotal += OpenAmount
                Else
                    If currencyRatesHt.ContainsKey(CurrencyID) Then
                        ConvertRate = currencyRatesHt.Item(CurrencyID)
                        UnpaidTotal += OpenAmount * ConvertRate
                    Else
                        UnpaidTotal += OpenAmount
                    End If
                End If

            Next

            data.Add("UnpaidAmount", UnpaidTotal)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Reads the user's ShowExpenseReportItems connector setting and returns the rows of
        ''' sptCCEntryGetTodayList as connectorCounts.
        ''' </summary>
        Public Function loadCCConnectorCounts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim _appsession As New GALTEVIO.Framework.AppSession("user", userKey)
            Dim user_options As ASObject = _appsession.getSettings(userKey, "creditCardConnector")
            Dim showExpenseReportItems As Short = user_options("creditCardConnector")("ShowExpenseReportItems")

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@ShowExpenseReportItems", showExpenseReportItems, 0, 0)

            data.Add("connectorCounts", db.ExecuteDataTable("sptCCEntryGetTodayList"))

            Return setResponse()
        End Function

        ''' <summary>
        ''' Only prepares the client package for the open items list on first load; it returns no
        ''' list rows itself.
        ''' </summary>
        Public Function loadItemList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not loaded("loaded") Then
                Dim clientVars As String = _
                        "w_zipcode,w_citycode,w_unittype,w_location"
                Dim clientScripts As String = _
                        "adminUserSettings,purch_editpo,quote_edit,purch_editvoucher"
                Dim clientListeners As String = ""
                Dim clientTopics As String = "myTasks|openItemsList"

                packageSetup(data, clientVars, clientScripts, clientListeners, clientTopics, "")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns a count for each open-item category whose setting equals "1". Categories that
        ''' are switched off are left out of the result rather than set to zero.
        ''' </summary>
        Public Function getOpenItemsCounts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim counts As New ASObject
            Dim settings As New ASObject

            Dim appSession As New GALTEVIO.Framework.AppSession(userKey)

            settings = appSession.getSettings(userKey, "purchasingToday")("purchasingToday")

            ' Settings sent by the client win key by key, and stored keys missing from them are
            ' filled in. MyOpenItemsOnly is then forced back to the stored value. Example: stored
            ' {PrintChecks "1", MyOpenItemsOnly True} plus sent {PrintChecks "0", MyOpenItemsOnly
            ' False} gives PrintChecks "0" with MyOpenItemsOnly True.
            If parms.ContainsKey("settings") Then
                Dim MyOpenItemsOnly As Boolean = OverrideBlank(settings("MyOpenItemsOnly"), False, "")
                Dim updatedsettings As ASObject = parms("settings")

                For Each entry As DictionaryEntry In settings
                    If Not updatedsettings.ContainsKey(entry.Key) Then
                        updatedsettings(entry.Key) = entry.Value
                    End If
                Next
                settings = updatedsettings
                settings("MyOpenItemsOnly") = MyOpenItemsOnly
            End If

            ' aid reaches only the request log in getItemCount; it does not change any count.
            Dim aid As String = OverrideBlank(parms("aid"))
            Dim topicRTN As String = OverrideBlank(parms("topicRTN"))
            Dim batchID As String = ""

            ' One GUID is made per call, only when a topicRTN is given, and passed to every count
            ' so all log entries from one refresh share a batch ID. Without topicRTN it stays
            ' empty and nothing is logged.
            If topicRTN.Length > 0 Then
                batchID = Guid.NewGuid().ToString()
            End If

            If settings("PrintChecks") = "1" Then
                counts("PrintChecks") = getItemCount(OpenItemQuery.PrintChecks, False, aid, batchID, topicRTN)
            End If
            If settings("CCNotSent") = "1" Then
                counts("CCNotSent") = getItemCount(OpenItemQuery.CCNotSent, False, aid, batchID, topicRTN)
            End If
            If settings("CCNotViewed") = "1" Then
                counts("CCNotViewed") = getItemCount(OpenItemQuery.CCNotViewed, False, aid, batchID, topicRTN)
            End If
            If settings("WaitingToSend") = "1" Then
                counts("WaitingToSend") = getItemCount(OpenItemQuery.WaitingToSend, False, aid, batchID, topicRTN)
            End If
            If settings("WaitingForApproval") = "1" Then
                counts("WaitingForApproval") = getItemCount(OpenItemQuery.WaitingForApproval, False, aid, batchID, topicRTN)
            End If
            ' The setting key is WaitingToCreateInvoices, while the enum member is
            ' WaitingToCreateVendorInvoices.
            If settings("WaitingToCreateInvoices") = "1" Then
                counts("WaitingToCreateInvoices") = getItemCount(OpenItemQuery.WaitingToCreateVendorInvoices, False, aid, batchID, topicRTN)
            End If
            ' Only orders, requests for quotes and unapproved orders honour MyOpenItemsOnly; every
            ' other category is counted with False.
            If settings("OpenItemsOrders") = "1" Then
                counts("OpenItemsOrders") = getItemCount(OpenItemQuery.OpenItemsOrders, OverrideBlank(settings("MyOpenItemsOnly"), False, ""), aid, batchID, topicRTN)
            End If
            If settings("OpenRequestsForQuotes") = "1" Then
                counts("OpenRequestsForQuotes") = getItemCount(OpenItemQuery.OpenRequestsForQuotes, OverrideBlank(settings("MyOpenItemsOnly"), False, ""), aid, batchID, topicRTN)
            End If
            If settings("UnapprovedOrders") = "1" Then
                counts("UnapprovedOrders") = getItemCount(OpenItemQuery.UnapprovedOrders, OverrideBlank(settings("MyOpenItemsOnly"), False, ""), aid, batchID, topicRTN)
            End If
            If settings("RejectedInvoices") = "1" Then
                counts("RejectedInvoices") = getItemCount(OpenItemQuery.RejectedInvoices, False, aid, batchID, topicRTN)
            End If
            If settings("ScheduledInvoices") = "1" Then
                counts("ScheduledInvoices") = getItemCount(OpenItemQuery.ScheduledInvoices, False, aid, batchID, topicRTN)
            End If
            If settings("UnsubmittedOrders") = "1" Then
                counts("UnsubmittedOrders") = getItemCount(OpenItemQuery.UnsubmittedOrders, False, aid, batchID, topicRTN)
            End If
            If settings("ScheduledTransactions") = "1" Then
                counts("ScheduledTransactions") = getItemCount(OpenItemQuery.ScheduledTransactions, False, aid, batchID, topicRTN)
            End If

            data.Add("openItemsCounts", counts)

            Return setResponse()
        End Function

        Private Function getItemCount(ByVal OpenItemQuery As OpenItemQuery, Optional MyOpenItemsOnly As Boolean = False, Optional aid As String = "", Optional ByVal batchID As String = "", Optional ByVal topicRTN As String = "") As Integer

            ' Logging is best-effort: any exception from logClientRTNRequest is swallowed, so a
            ' logging failure never stops the count.
            If topicRTN.Length > 0 Then
                Try
                    logClientRTNRequest(0, userKey, aid, batchID, "PurchasingToday.getOpenItemsCounts", 0, 0, "topicRTN:" & topicRTN & "; OpenItemQuery:" & OpenItemQuery.ToString)
                Catch ex As Exception

                End Try
            End If


            Dim itemCount As Integer = 0
            db.RemoveParameters(False)
            db.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CountOnly", 1, 0, 0)
            db.AddParameter("@MyOpenItemsOnly", MyOpenItemsOnly, 0, 0)
            ' The cache-clear flag is true only when topicRTN is exactly "refreshCounts".
            db.AddParameter("@ClearCache", DBBoolValue(topicRTN = "refreshCounts"), 0, 0)

            db.ExecNonQuery("spTodayPurchasingOpenItems")

            itemCount = db.ReturnValue

            Return itemCount
        End Function

        ''' <summary>
        ''' A missing openItemQuery becomes 0, which matches no OpenItemQuery member.
        ''' MyOpenItemsOnly always comes from the stored settings here, never from the request.
        ''' </summary>
        Public Function getOpenItemList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim settings As New ASObject
            Dim OpenItemQuery As OpenItemQuery = OverrideBlank(parms("openItemQuery"), 0, "")

            Dim appSession As New GALTEVIO.Framework.AppSession(userKey)
            settings = appSession.getSettings(userKey, "purchasingToday")("purchasingToday")

            data.Add("openItemsList", getOpenItemList(OpenItemQuery, OverrideBlank(settings("MyOpenItemsOnly"), False, "")))
            Return setResponse()
        End Function

        Private Function getOpenItemList(ByVal OpenItemQuery As OpenItemQuery, Optional MyOpenItemsOnly As Boolean = False) As DataTable
            db.RemoveParameters(False)
            db.AddParameter("@ListEnum", OpenItemQuery, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CountOnly", 0, 0, 0)
            db.AddParameter("@MyOpenItemsOnly", MyOpenItemsOnly, 0, 0)
            dt = db.ExecuteDataTable("spTodayPurchasingOpenItems")

            Return dt
        End Function

        ''' <summary>
        ''' Meetings and calendars come from the Today module, called with the same request. Only
        ''' its events and calendarList entries are copied into the response.
        ''' </summary>
        Public Function getEvents(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' use the Today module for loading meetings
            Dim meetings As ASObject = WJAPP.Modules.User.Today.loadTodayMeetingsAndTime(request)

            data("events") = meetings("events")
            data("calendarList") = meetings("calendarList")

            Return setResponse()
        End Function


        ''' <summary>
        ''' ActionDate defaults to today. Its string form goes to the procedure as the feed date,
        ''' while the DateTime form is used only to work out the time-zone offset.
        ''' </summary>
        Public Function getDailyFeed(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim ActionDate As DateTime = OverrideBlank(parms("actionDate"), Today)
            Dim ActionDateStr As String = OverrideBlank(parms("actionDate"), Today.ToShortDateString)
            Dim currentUserOnly As Boolean = OverrideBlank(parms("currentUserOnly"), False, "")
            data("dailyFeed") = getDailyFeed(ActionDateStr, OverrideBlank(parms("projectOption"), 0, ""), ActionDate, currentUserOnly)
            Return setResponse()
        End Function

        ''' <summary>
        ''' filterUserKey is the session user only when currentUserOnly is set; otherwise -1 is
        ''' sent, as it is for the department and GL company keys.
        ''' </summary>
        Private Function getDailyFeed(ByVal ActionDate As String, ByVal projectOption As Long, ByVal currentDate As Date, Optional currentUserOnly As Boolean = False) As DataTable
            Dim row As DataRow = f.GetUserRow(userKey)
            Dim offset As TimeSpan = getTimeZoneOffset(currentDate, row("TimeZone"))
            Dim filterUserKey As Long
            If currentUserOnly = True Then
                filterUserKey = userKey
            Else
                filterUserKey = -1
            End If
            db.RemoveParameters(False)
            db.AddParameter("@UserKey", filterUserKey, 0, 0)
            db.AddParameter("@DepartmentKey", -1, 0, 0)
            db.AddParameter("@ProjectOption", projectOption, 0, 0)
            db.AddParameter("@GLCompanyKey", -1, 0, 0)
            db.AddParameter("@SessionUserKey", userKey, 0, 0)
            db.AddParameter("@FeedDate", ActionDate, 0, 0)
            ' Only the whole-hours part of the offset is sent. An offset of 5 hours 30 minutes is
            ' sent as 5, and -3:30 as -3.
            db.AddParameter("@UTCOffsetHours", offset.Hours, 0, 0)
            db.AddParameter("@ShowBlankProjects", 1, 0, 0) ' show blank projects always
            dt = db.ExecuteDataTable("sptActionLogGetList")

            ' ActionDate values are converted to the user's time zone after the query, because the
            ' procedure received only whole hours.
            TableToLocalTime(dt, "ActionDate", row("TimeZone"), 0, Nothing)
            ActivityToConversation(dt, "EntitySubject")
            Return dt
        End Function

        ''' <summary>
        ''' Maps a recurring transaction entity name to the one right needed to generate it. Any
        ''' entity other than the five listed, including an empty string, returns False.
        ''' </summary>
        Private Function canGenerate(ByVal entity As String) As Boolean
            Dim result As Boolean = False

            Select Case entity
                Case "VOUCHER"
                    result = hasRight("purch_editvoucher", True)
                Case "PAYMENT"
                    result = hasRight("purch_editpayment", True)

                Case "INVOICE"
                    result = hasRight("billingeditinvoice", True)

                Case "RECEIPT"
                    result = hasRight("billingpayments", True)

                Case "GENJRNL"
                    result = hasRight("gl_journalentry", True)
            End Select

            Return result
        End Function

        Public Function generate(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            db.RemoveParameters(False)
            ' The @RecurTranKey parameter added here is also used by sptRecurTranGenerate below,
            ' because parameters are not removed between the entity lookup and the generation.
            db.AddParameter("@RecurTranKey", OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""), 0, 0)
            ' A missing key or row gives an empty entity, which canGenerate rejects.
            If Not canGenerate(OverrideNull(db.ExecScalar(CommandType.Text, "select Entity from tRecurTran (nolock) where RecurTranKey = @RecurTranKey"), "")) Then
                MyBase.appendError("You do not have the right to create this kind of transaction", "row", "", "")
                Return setResponse()
            End If
            Try
                ' A failure is reported as a row error instead of being thrown. The procedure's
                ' return value is still added as newKey below.
                db.ExecNonQuery("sptRecurTranGenerate")
            Catch ex As Exception
                MyBase.appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
            End Try


            data.Add("newKey", db.ReturnValue)

            Return setResponse()
        End Function

        Public Function generateMultiple(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim selectedItems As Array = parms("selectedItems")
            Dim entity As String = ""
            Dim rejected As Boolean
            Dim generated As Boolean = True

            ' An empty selection returns at once with no data.
            If selectedItems.Length = 0 Then Return setResponse()

            ' A single selection has its own path. A denied right gives the specific error message
            ' rather than the summary used below. NewKey is assigned after the Try block here,
            ' whereas the loop below assigns it only when generation succeeds.
            If selectedItems.Length = 1 Then
                entity = OverrideBlank(selectedItems(0)("Entity"), "")
                If canGenerate(entity) Then


                    db.RemoveParameters(False)
                    db.AddParameter("@RecurTranKey", OverrideBlank(selectedItems(0)("RecurTranKey"), 0, ""), 0, 0)
                    Try
                        db.ExecNonQuery("sptRecurTranGenerate")
                    Catch ex As Exception
                        MyBase.appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                    End Try

                    selectedItems(0)("NewKey") = db.ReturnValue
                Else
                    MyBase.appendError("You do not have the right to create this kind of transaction", "row", "", "")
                End If
                data.Add("returnItems", selectedItems)

                Return setResponse()
            End If

            ' Each item is checked and generated on its own, so one denied or failing item does
            ' not stop the rest. Generation errors are appended per item.
            For i As Short = 0 To selectedItems.Length - 1

                entity = OverrideBlank(selectedItems(i)("Entity"), "")

                If canGenerate(entity) Then


                    db.RemoveParameters(False)
                    db.AddParameter("@RecurTranKey", OverrideBlank(selectedItems(i)("RecurTranKey"), 0, ""), 0, 0)
                    Try
                        db.ExecNonQuery("sptRecurTranGenerate")
                        selectedItems(i)("NewKey") = db.ReturnValue
                    Catch ex As Exception
                        MyBase.appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
                    End Try
                Else
                    ' generated is never changed from True, so any item without the right sets
                    ' rejected, and one summary error is added after the loop.
                    rejected = rejected Or generated
                End If
            Next

            data.Add("returnItems", selectedItems)

            If rejected Then
                MyBase.appendError("Some transactions could not be created because you do not have the right to do so", "row", "", "")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Applies a bulk action to open items. listEnum uses the numeric values of OpenItemQuery
        ''' members WaitingToSend (4), WaitingForApproval (5) and WaitingToCreateVendorInvoices (6);
        ''' any other value does nothing.
        ''' </summary>
        Public Function processListAction(ByVal request As ASObject) As ASObject
            ' Me.response is needed because the local variable response declared below hides the
            ' inherited member throughout this method.
            If Not initRequest(request, True, False) Then Return Me.response

            Dim listEnum As Integer = OverrideBlank(parms("listEnum"), 0, "")
            Dim actionKey As Integer = OverrideBlank(parms("actionKey"), 0, "")

            Dim items As Array = parms("items")
            Dim response As ASObject

            Select Case listEnum
                ' Each item's EntityKey is submitted for approval as a voucher key, and one
                ' request object is reused for all items.
                Case 4
                    Dim r As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                    Dim v As Voucher = New Voucher

                    For Each item As ASObject In CType(parms("items"), Object())
                        r.addParam("VoucherKey", item("EntityKey"))
                        v.submitForApproval(r)
                    Next

                Case 5
                    Dim r As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                    Dim v As Voucher = New Voucher

                    For Each item As ASObject In CType(parms("items"), Object())
                        ' For approval the key is wrapped in a Voucher object inside the request,
                        ' unlike submission, which passes VoucherKey directly.
                        Dim params As ASObject = New ASObject
                        params("VoucherKey") = item("EntityKey")
                        r.addParam("Voucher", params)
                        v.approve(r)
                    Next

                Case 6
                    Dim r As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                    Dim ex As New Modules.User.ExpenseReport
                    For Each item As ASObject In CType(parms("items"), Object())

                        ' EntityKey is copied into ExpenseEnvelopeKey on the item itself, and the
                        ' whole item is passed as data.
                        item("ExpenseEnvelopeKey") = OverrideBlank(item("EntityKey"))
                        r.addParam("data", item)

                        ' actionKey 1 creates an invoice only for items without an InvoiceNumber;
                        ' any other actionKey marks the item paid. Only the first error of a
                        ' failed createInvoice is copied, and only while no error has been
                        ' recorded yet, so at most one such message is reported.
                        If actionKey = 1 Then
                            If OverrideBlank(item("InvoiceNumber"), "").Length = 0 Then
                                response = ex.createInvoice(r)

                                If Not errorsExist Then
                                    If response("errors") IsNot Nothing Then
                                        If response("errors").Count > 0 Then
                                            appendError(response("errors")(0)("message"), "row", "", "")
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ex.setPaid(r)
                        End If

                    Next
            End Select

            Return setResponse()

        End Function

        ''' <summary>
        ''' Approves each listed order that the user may approve by writing status 4. It logs the
        ''' event, optionally emails the creator, and returns the orders that were updated.
        ''' </summary>
        Public Function approveOrders(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim orders As Array = parms("orders")
            Dim options As ASObject = parms("options")

            Dim ApprovedByKey As Long = 0
            Dim CreatedByKey As Long = 0
            Dim CreatedByEmail As String = ""
            Dim orderKey As Long = 0
            Dim projectKey As Long = 0
            Dim status As Long = 0

            Dim approvedOrders As ArrayList = New ArrayList
            Dim poNumber As String = ""
            Dim submitApproved As Boolean
            Dim SendEmail As Boolean = OverrideBlank(options("SendEmail"), False, "")
            Dim approvalLimit As Double = 0
            Dim totalCost As Double = 0

            db.RemoveParameters(False)
            ' The user's POLimit, or 0 when null, caps the AmountNet of orders with no assigned
            ' approver that this user can approve.
            approvalLimit = OverrideNull(db.ExecScalar(CommandType.Text, "select isnull(POLimit,0) AS POLimit from tUser (nolock) where UserKey = " & userKey), "")

            For Each order In orders

                ApprovedByKey = OverrideBlank(order("ApprovedByKey"), 0, "")
                CreatedByKey = OverrideBlank(order("CreatedByKey"), 0, "")
                CreatedByEmail = OverrideBlank(order("CreatedByEmail"), "")
                orderKey = OverrideBlank(order("EntityKey"), 0, "")
                status = OverrideBlank(order("OrderStatus"), 0, "")
                projectKey = OverrideBlank(order("ProjectKey"), 0, "")
                poNumber = OverrideBlank(order("PurchaseOrderNumber"), "")
                totalCost = OverrideBlank(order("AmountNet"), 0.0, "", 2)
                submitApproved = False

                ' An order assigned to this user, or one with no assigned approver whose AmountNet
                ' is within the user's limit, qualifies when its status is not 1. For the user's
                ' own orders the same two cases qualify regardless of status. Example: with limit
                ' 5000, an unassigned order of 3000 with status 2 is approved; the same order at
                ' 6000 is skipped without an error.
                If ApprovedByKey = userKey And Not status = 1 Then
                    submitApproved = True
                End If

                If ApprovedByKey = 0 And Not status = 1 And approvalLimit >= totalCost Then
                    submitApproved = True
                End If

                If CreatedByKey = userKey Then
                    If ApprovedByKey = userKey Then
                        submitApproved = True
                    End If

                    If ApprovedByKey = 0 And approvalLimit >= totalCost Then
                        submitApproved = True
                    End If
                End If

                If submitApproved Then
                    db.RemoveParameters(False)
                    db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, orderKey, 0, 0)
                    db.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0) 'APPROVED
                    db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey, 0, 0)
                    db.AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
                    db.ExecNonQuery("sptPurchaseOrderUpdateStatus")

                    ' A negative return value is reported as an error under the order key, and the
                    ' order is left out of approvedOrders.
                    If db.ReturnValue < 0 Then
                        appendError(db.ReturnValue.ToString, "", orderKey, "purchaseorder")
                    Else
                        approvedOrders.Add(order)
                        'Send Email
                        If CreatedByKey > 0 And Not CreatedByKey = userKey And CreatedByEmail.Length > 0 And SendEmail Then
                            f.LogEvent(companyKey, userKey, "Purchase Order", orderKey, "Approved", projectKey, "Purchase Order " & poNumber & " was approved (mass approval, emails sent)", poNumber, "", 0)
                            sendApprovalEmail(request, companyKey, userKey, orderKey, CreatedByEmail, poNumber)
                        Else
                            f.LogEvent(companyKey, userKey, "Purchase Order", orderKey, "Approved", projectKey, "Purchase Order " & poNumber & " was approved (mass approval)", poNumber, "", 0)
                        End If
                    End If
                    ' Called for every order sent to the status update, including ones whose
                    ' update returned an error.
                    PurchaseOrder.POUpdatedRTN(companyKey, userKey, orderKey, PurchaseOrder.POKind.PurchaseOrder, False)
                End If
            Next

            ' Holds the order objects as received, only for updates that succeeded.
            data("approvedOrders") = approvedOrders.ToArray

            Return setResponse()

        End Function

        ''' <summary>
        ''' Sets each order to status 2, logs the submission and emails the approvers, then returns
        ''' the orders that were updated.
        ''' </summary>
        Public Function submitOrders(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim orders As Array = parms("orders")

            Dim orderKey As Long = 0
            Dim porow As DataRow
            Dim purchaseTypeStr As String = ""
            Dim purchaseOrder As New PurchaseOrder
            Dim poType As Integer
            Dim vendorID As String
            Dim poNumber As String = ""
            Dim projectKey As Long = 0
            Dim GLCompanyKey As Long = 0
            Dim totalCost As Double = 0
            Dim poApprovedByKey As Long = 0

            Dim submittedOrders As ArrayList = New ArrayList

            For Each order In orders
                orderKey = OverrideBlank(order("EntityKey"), 0, "")
                ' Access is checked per order inside the loop. A denied order ends the whole call
                ' with access denied, while orders earlier in the list have already been
                ' submitted.
                If Not checkAccess("tPurchaseOrder", orderKey, "", True, False, False, "") Then
                    Return setResponseAccessDenied()
                End If
                ' The order row is read before the status update, so porow still holds the
                ' approver assigned beforehand, which is used below to choose email recipients.
                porow = f.GetOrderRow(orderKey)
                poNumber = OverrideBlank(porow("PurchaseOrderNumber"))
                poType = OverrideBlank(porow("POKind"), 0, "")
                purchaseTypeStr = purchaseOrder.getOrderType(poType)

                db.RemoveParameters(False)
                db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, orderKey, 0, 0)
                ' Submission clears ApprovedByKey to null and records the submitting user.
                db.AddParameter("@Status", SqlDbType.SmallInt, 16, 2, 0, 0) 'SUBMITTED
                db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                db.AddParameter("@ApprovalComments", String.Empty, 0, 0)
                db.AddParameter("@SubmittedByKey", userKey, 0, 0)
                db.ExecNonQuery("sptPurchaseOrderUpdateStatus")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue.ToString, "", orderKey, "purchaseorder")
                Else
                    submittedOrders.Add(order)
                    ' The project and the vendor ID for the log entry are looked up after the
                    ' update succeeds.
                    projectKey = purchaseOrder.getOrderProject(orderKey)
                    vendorID = OverrideBlank(f.GetCompanyRow(porow("VendorKey"))("VendorID"))
                    f.LogEvent(companyKey, userKey, purchaseTypeStr, orderKey, "Submitted", projectKey, purchaseTypeStr & " " & poNumber & " was submitted for approval", poNumber, vendorID, 0)
                    PurchaseOrder.POUpdatedRTN(companyKey, userKey, orderKey, PurchaseOrder.POKind.PurchaseOrder, False)

                    ' Email approval notifications
                    GLCompanyKey = OverrideBlank(porow("GLCompanyKey"), 0, "")
                    ' Cost is converted with the order's exchange rate before approvers are
                    ' chosen: TotalCost 500 at ExchangeRate 1.2 gives an @OrderAmount of 600.
                    ' Missing values count as 0 and 1.0.
                    totalCost = OverrideBlank(porow("TotalCost"), 0.0, "", 6) * OverrideBlank(porow("ExchangeRate"), 1.0, "", 6)
                    poApprovedByKey = OverrideBlank(porow("ApprovedByKey"), 0, "")
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    db.AddParameter("@OrderAmount", SqlDbType.Money, totalCost)
                    db.AddParameter("@Type", poType, 0, 0)
                    db.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)

                    Dim dv As DataView = db.ExecuteDataView("sptPurchaseOrderGetApproverList")
                    Dim mail As New EmailV2(companyKey, userKey)

                    ' When the order already named an approver, the approver list is narrowed to
                    ' that user only. Otherwise everyone returned for this amount, type and GL
                    ' company is addressed.
                    If poApprovedByKey > 0 Then dv.RowFilter = "UserKey = " & poApprovedByKey

                    With mail
                        ' Recipients, subject and sender are set only when processEmailPage
                        ' returns a positive value; otherwise no approval email is sent.
                        If .processEmailPage(EmailV2.EmailType.PurchaseOrderAwaitingApproval, orderKey, Nothing, False, Nothing) > 0 Then
                            For Each dr As DataRowView In dv
                                .addTo(OverrideNull(dr("Email")), OverrideNull(dr("UserName")))
                            Next
                            .subject = purchaseTypeStr & .localizeSubject("|36429|: |", EmailV2.EmailType.PurchaseOrderAwaitingApproval) & poNumber & .localizeSubject("|36419| has been sent to you for approval|", EmailV2.EmailType.PurchaseOrderAwaitingApproval)
                            .from = userEmail
                            .sendMail("approvals", "", 0, "", 0, True, True)
                        End If
                    End With

                End If

            Next

            data("submittedOrders") = submittedOrders.ToArray
            Return setResponse()

        End Function

        ''' <summary>
        ''' Emails the order's creator that the order was approved and attaches the purchase order
        ''' report generated for this order.
        ''' </summary>
        Private Sub sendApprovalEmail(ByVal request As ASObject, ByVal companyKey As Long, ByVal userKey As Long, ByVal purchaseOrderKey As Long, ByVal toEmail As String, ByVal purchaseOrderNumber As String)
            Dim email As New EmailV2(companyKey, userKey)
            Dim attachmentFileName As String
            Dim attachmentFullPath As String
            With email
                If .processEmailPage(EmailV2.EmailType.PurchaseOrderApproved, purchaseOrderKey, Nothing, False, Nothing) > 0 Then
                    ' The report is generated first, and its file name is resolved under
                    ' report_files for the current HTTP request, so this needs HttpContext.Current
                    ' to be available.
                    attachmentFileName = getReportFile(request, purchaseOrderKey, 0, 0, 0)
                    attachmentFullPath = HttpContext.Current.Server.MapPath("report_files/" & attachmentFileName)

                    ' attach pdf report
                    .addTo(toEmail, "")
                    .subject = .localizeSubject("|36428|Purchase Order: |", EmailV2.EmailType.PurchaseOrderApproved) & _
                        purchaseOrderNumber & .localizeSubject("|36416| has been approved|", EmailV2.EmailType.PurchaseOrderApproved)
                    .from = userEmail
                    .addAttachment(attachmentFullPath)
                    .sendMail("approvals", "", 0, "", 0, True, True)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Runs the purchase order report for one key and returns the file name it produced. It
        ''' overwrites request("parameters") on the caller's request object, so that request no
        ''' longer carries its original parameters afterwards. The Long key passed by
        ''' sendApprovalEmail is converted to String when passed.
        ''' </summary>
        Private Function getReportFile(ByVal request As ASObject, ByVal key As String, Optional ByVal restrictUserKey As Long = 0, Optional ByVal isEmail As Long = 0, Optional ByVal mediaWorksheetKey As Long = 0) As String

            Dim prpt As New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder
            Dim prptParams As New ASObject
            prptParams("PurchaseOrderKeys") = key
            ' RestrictUserKey is added only when above 0, while IsEmail and MediaWorksheetKey are
            ' always sent, defaulting to 0.
            If restrictUserKey > 0 Then prptParams("RestrictUserKey") = restrictUserKey
            prptParams("IsEmail") = isEmail
            prptParams("MediaWorksheetKey") = mediaWorksheetKey
            request("parameters") = prptParams
            Dim response As ASObject = prpt.run(request)
            Return response("fileName")
        End Function
    End Class
End Namespace
