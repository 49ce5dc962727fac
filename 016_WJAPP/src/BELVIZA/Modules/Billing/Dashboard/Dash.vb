' Serves a billing dashboard to remote Fluorine clients, using ASObject requests and responses.
' Each public method first passes the request through initRequest and returns its prepared
' response if that fails. Otherwise it fills parameters on the shared data helper d, runs one
' stored procedure, places the result in data and packages it with setResponse. Every query method
' clears d's parameters first, so parameters left by an earlier call are not sent again. Only
' getAgingData reshapes its result, folding the aging rows into four chart buckets whose FromDays
' and ToDays match the parameters getAgingDetails accepts.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing.Dashboard
    Public Class Dash
        Inherits RemoteObjectHandler

        Public Function loadDash(ByVal request As ASObject) As ASObject
            ' Stops here when initRequest fails and returns the response it already prepared.
            If Not Me.initRequest(request, True, False) Then Return Me.response
            ' This entry point is the only method in the class that calls hasRight; the query
            ' methods below make no rights check of their own.
            If Not hasRight("menu_dashBill", True) Then Return setResponseAccessDenied()
            ' packageSetup runs only while loaded is false, so repeat loads skip resending the
            ' listed adminUserSettings fields and the "billingDashboard" setup.
            If Not loaded Then
                packageSetup(data, , "adminUserSettings", "MultiCurrency,UseGLCompany,FirstMonth", "billingDashboard")
            End If

            Return setResponse()
        End Function

        Public Function getAgingData(ByVal request As ASObject) As ASObject


            If Not Me.initRequest(request, True, False) Then Return Me.response

            ' The as-of date falls back to Me.Today as a short date string, so a request without a
            ' date ages balances as of the current day.
            Dim strAsOfDate As String = OverrideBlank(parms("AsOfDate"), Me.Today.ToShortDateString)
            ' Bucket limits default to 30, 60 and 90 days; the same values go to the stored
            ' procedure and into the chart labels below, which keeps the two consistent.
            Dim Period1 As Integer = OverrideBlank(parms("Period1"), 30, "")
            Dim Period2 As Integer = OverrideBlank(parms("Period2"), 60, "")
            Dim Period3 As Integer = OverrideBlank(parms("Period3"), 90, "")


            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@AsOfDate", strAsOfDate)
            d.AddParameter("@ClientKey", DBValue(parms("ClientKey")))
            d.AddParameter("@ParentClientKey", DBValue(parms("ParentClientKey")))
            d.AddParameter("@ClassKey", DBValue(parms("ClassKey")))
            d.AddParameter("@ProjectKey", DBValue(parms("ProjectKey")))
            ' Flag-style filters get a fixed default of 0 or 1 when blank, while the key filters
            ' and OlderThan only pass through DBValue.
            d.AddParameter("@PostStatus", OverrideBlank(parms("PostStatus"), 0, ""))
            d.AddParameter("@AdvBill", OverrideBlank(parms("AdvBill"), 0, ""))
            d.AddParameter("@Receipts", OverrideBlank(parms("Receipts"), 0, ""))
            d.AddParameter("@AgingDateOption", OverrideBlank(parms("AgingDateOption"), 1, ""))
            d.AddParameter("@OlderThan", DBValue(parms("OlderThan")))
            d.AddParameter("@ARAccountKey", DBValue(parms("ARAccountKey")))
            d.AddParameter("@Days1", Period1)
            d.AddParameter("@Days2", Period2)
            d.AddParameter("@Days3", Period3)
            d.AddParameter("@SummaryOnly", OverrideBlank(parms("SummaryOnly"), 0, ""))
            d.AddParameter("@AdvBillSalesTax", OverrideBlank(parms("AdvBillSalesTax"), 1, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), -1, ""))
            d.AddParameter("@Invoices", OverrideBlank(parms("Invoices"), 1, ""))    'Returns invoices and adv bill invoices
            d.AddParameter("@CurrencyID", DBValue(parms("CurrencyID")))

            ' Each returned row must carry numeric Period0 to Period3 columns, because they are
            ' summed below.
            Me.dt = d.ExecuteDataTable("spRptInvoiceAging")

            Dim r As Object

            'aggregate 
            Dim sums As New ASObject
            ' Sums start at 0, so an empty result still yields four buckets, each with Value 0.
            sums.Add("Period0", 0)
            sums.Add("Period1", 0)
            sums.Add("Period2", 0)
            sums.Add("Period3", 0)

            ' Late-bound addition: after the loop sums("PeriodN") holds the total of bucket N
            ' across all aging rows.
            For Each r In dt.Rows
                sums("Period0") += r("Period0")
                sums("Period1") += r("Period1")
                sums("Period2") += r("Period2")
                sums("Period3") += r("Period3")

            Next

            Dim tble As DataTable = New DataTable()
            Dim row As DataRow = tble.NewRow()

            ' Only Value is typed, as Decimal for charting; FromDays and ToDays hold the bucket
            ' limits as text.
            tble.Columns.Add("ItemLabel")
            tble.Columns.Add("Value", Type.[GetType]("System.Decimal"))
            tble.Columns.Add("FromDays")
            tble.Columns.Add("ToDays")
            tble.Columns.Add("color")

            ' With the default limits, the four labels read "0-30", "31-60", "61-90" and "91+".
            row("ItemLabel") = "0-" + Period1.ToString()
            row("Value") = Convert.ToDecimal(sums("Period0"))
            row("FromDays") = "0"
            row("ToDays") = Period1.ToString()
            row("color") = "#7bb724"

            tble.Rows.Add(row)

            row = tble.NewRow()
            row("ItemLabel") = (Period1 + 1).ToString() + "-" + Period2.ToString()
            row("Value") = Convert.ToDecimal(sums("Period1"))
            ' FromDays is the previous limit (30 with defaults), not the label's first day (31),
            ' so each row states its range by its boundaries.
            row("FromDays") = Period1.ToString()
            row("ToDays") = Period2.ToString()
            row("color") = "#f9c301"

            tble.Rows.Add(row)

            row = tble.NewRow()
            row("ItemLabel") = (Period2 + 1).ToString() + "-" + Period3.ToString()
            row("Value") = Convert.ToDecimal(sums("Period2"))
            row("FromDays") = Period2.ToString()
            row("ToDays") = Period3.ToString()
            row("color") = "#d0333e"

            tble.Rows.Add(row)

            row = tble.NewRow()
            ' The last bucket is open-ended: its label ends in "+" and its ToDays is set to 0.
            row("ItemLabel") = (Period3 + 1).ToString() + "+"
            row("Value") = Convert.ToDecimal(sums("Period3"))
            row("FromDays") = Period3.ToString()
            row("ToDays") = 0
            row("color") = "#333333"

            tble.Rows.Add(row)


            ' Only the four-row chart table goes into the response; the raw aging rows in dt are
            ' not added.
            data.Add("aging", tble)
            'package it up
            Return Me.setResponse()

        End Function

        Public Function getOpenAmountsByClient(ByVal request As ASObject) As ASObject


            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            ' Here the request keys are lower camel case (glCompanyKey, currencyID), unlike
            ' getAgingData. A blank GL company becomes -1 and a blank currency an empty string.
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))

            Me.dt = d.ExecuteDataTable("sptInvoiceGetOpenAmountByClient")
            ' The table is added to data directly, while most later methods go through addTable.
            data.Add("openAmounts", dt)

            'package it up
            Return Me.setResponse()

        End Function

        Public Function getBillingData(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            ' Month and year default to the current month and year from Now, and the ytd flag is
            ' converted with DBBoolValue.
            d.AddParameter("@Month", OverrideBlank(parms("month"), Now.Month, ""))
            d.AddParameter("@Year", OverrideBlank(parms("year"), Now.Year, ""))
            d.AddParameter("@YTD", DBBoolValue(parms("ytd")))
            d.AddParameter("@LimitToAM", OverrideBlank(parms("limitToAM"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))

            ' Expects at least five result sets in this fixed order; with fewer, Tables(n) throws
            ' before any response is set.
            Dim ds As DataSet = d.ExecuteDataset("sptBillingGetMonthAmounts")
            Me.addTable(ds.Tables(0), "revenue")
            Me.addTable(ds.Tables(1), "actions")
            Me.addTable(ds.Tables(2), "writeoffs")
            Me.addTable(ds.Tables(3), "notBilledThisMonth")
            Me.addTable(ds.Tables(4), "difference")

            Return Me.setResponse()
        End Function

        Public Function getAgingDetails(ByVal request As ASObject) As ASObject


            If Not Me.initRequest(request, True, False) Then Return Me.response

            ' AsOfDate defaults exactly as in getAgingData, so detail rows match the summary when
            ' the client sends the same date.
            Dim strAsOfDate As String = OverrideBlank(parms("AsOfDate"), Me.Today.ToShortDateString)

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            ' FromDays and ToDays correspond to one bucket row's limits from getAgingData, and
            ' both default to 0 when blank.
            d.AddParameter("@FromDays", OverrideBlank(parms("FromDays"), 0, ""))
            d.AddParameter("@ToDays", OverrideBlank(parms("ToDays"), 0, ""))
            d.AddParameter("@AsOfDate", strAsOfDate)
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", OverrideBlank(parms("CurrencyID"), ""))

            Me.dt = d.ExecuteDataTable("sptInvoiceGetListAging")
            data.Add("agingDetails", dt)

            'package it up
            Return Me.setResponse()

        End Function

        Public Function getBillingActionDetails(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            ' Unlike getBillingData, this detail query passes no GL company or currency filter.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@Month", OverrideBlank(parms("month"), Now.Month, ""))
            d.AddParameter("@Year", OverrideBlank(parms("year"), Now.Year, ""))
            d.AddParameter("@LimitToAM", OverrideBlank(parms("limitToAM"), 0, ""))
            d.AddParameter("@Action", OverrideBlank(parms("action"), 0, ""))

            Me.addTable(d.ExecuteDataTable("sptBillingGetMonthActionDetails"), "billingActionDetails")

            Return Me.setResponse()
        End Function

        Public Function getNotBilledThisMonthDetails(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@Month", OverrideBlank(parms("month"), Now.Month, ""))
            d.AddParameter("@Year", OverrideBlank(parms("year"), Now.Year, ""))
            d.AddParameter("@LimitToAM", OverrideBlank(parms("limitToAM"), 0, ""))
            ' ClientKey defaults to 0 when blank, alongside the usual month, year and
            ' account-manager filters.
            d.AddParameter("@ClientKey", OverrideBlank(parms("clientKey"), 0, ""))

            Me.addTable(d.ExecuteDataTable("sptBillingGetNotBilledThisMonth"), "notBilledThisMonthDetails")

            Return Me.setResponse()
        End Function

        Public Function getWriteOffDetails(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            ' WriteOffReasonKey defaults to 0. Like getBillingActionDetails, this query takes no
            ' GL company or currency filter.
            d.AddParameter("@WriteOffReasonKey", OverrideBlank(parms("writeOffReasonKey"), 0, ""))
            d.AddParameter("@Month", OverrideBlank(parms("month"), Now.Month, ""))
            d.AddParameter("@Year", OverrideBlank(parms("year"), Now.Year, ""))
            d.AddParameter("@YTD", DBBoolValue(parms("ytd")))
            d.AddParameter("@LimitToAM", OverrideBlank(parms("limitToAM"), 0, ""))

            Me.addTable(d.ExecuteDataTable("sptBillingGetWriteOffDetails"), "writeOffDetails")

            Return Me.setResponse()
        End Function

        Public Function getRevenueMonthDetails(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@Month", OverrideBlank(parms("month"), Now.Month, ""))
            d.AddParameter("@Year", OverrideBlank(parms("year"), Now.Year, ""))
            d.AddParameter("@YTD", DBBoolValue(parms("ytd")))
            d.AddParameter("@LimitToAM", OverrideBlank(parms("limitToAM"), 0, ""))
            ' Takes the same filters as getBillingData plus ClientKey, so the revenue detail can
            ' be narrowed to one client.
            d.AddParameter("@ClientKey", OverrideBlank(parms("clientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))

            Me.addTable(d.ExecuteDataTable("sptBillingGetMonthRevenueDetails"), "revenueMonthDetails")

            Return Me.setResponse()
        End Function

        Public Function getCurrentOpenAmounts(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            ' The filters match getOpenAmountsByClient plus ClientKey, which defaults to 0.
            d.AddParameter("@ClientKey", OverrideBlank(parms("clientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))

            Me.addTable(d.ExecuteDataTable("sptBillingGetCurrentOpenAmountsDetails"), "currentOpenAmountsDetails")

            Return Me.setResponse()
        End Function

    End Class
End Namespace
