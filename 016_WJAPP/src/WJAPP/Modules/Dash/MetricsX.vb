' Serves a financial metrics dashboard to a remote client through public request handlers. Each
' handler runs initRequest and checks the "acct_metrics" right before it touches any data, then
' returns the shared data package through setResponse. getMetricsMonitorSummary runs one stored
' procedure per metric for a single period and stores each value, with 0 when the value is null.
' It then sorts most values into a status band with a label, an Src code ("1", "2" or "3") and a
' color. loadMetricData sends a metric name to one private helper, which runs the matching
' procedure over several periods and attaches the whole result table. Every query reuses the
' inherited dbCommand, so each one must follow the same order: clear the parameters, add new ones,
' then execute.
Imports GALTEVIO.Framework
Imports MELVOTRO

Namespace WJAPP.Modules.Dash
''' <summary>
''' Remote handler whose public functions are the client entry points. They rely on members not
''' declared here (data, parms, response, dbCommand, companyKey, userKey), which become usable only
''' after initRequest succeeds.
''' </summary>
Public Class MetricsX
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Forces client-login validation for every entry point, whatever the caller passes. For
    ''' example, loadMetricData calls initRequest(request, True, False), yet the base still receives
    ''' validateClientLogin = True. Only validateTicket is passed through unchanged.
    ''' </summary>
    Public Overrides Function initRequest(request As com.TheSilentGroup.Fluorine.ASObject, Optional validateTicket As Boolean = True, Optional validateClientLogin As Boolean = False) As Boolean
        Return MyBase.initRequest(request, validateTicket, True)
    End Function

    Public Function initDashboard(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        '------------------------------------------------------
        '   CALL INIT REQUEST ON EVERY ENTRY POINT
        '------------------------------------------------------
        If Not initRequest(request) Then
            ' On a failed initRequest, response is returned as initRequest left it, and the
            ' permission check is skipped.
            Return response
        End If

        '----------------------------------------
        '   CHECK PERMISSIONS
        '----------------------------------------
        If Not hasRight("acct_metrics") Then
            Return setResponseAccessDenied()
        End If

        '------------------------------------------------------
        'BUILD PACKAGE SCHEMA IF NOT ALREADY LOADED
        '------------------------------------------------------
        If Not loaded("loaded") Then
            ' The "metricsDashBoard" package schema is built only when loaded("loaded") is false,
            ' so a repeat call keeps the package that already exists.
            packageSetup(data,,,, "metricsDashBoard")
        End If

        ' Returns the package with no metric values. Values come from getMetricsMonitorSummary or
        ' loadMetricData.
        Return setResponse()
    End Function

    Public Function getMetricsMonitorSummary(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        '------------------------------------------------------
        '   CALL INIT REQUEST ON EVERY ENTRY POINT
        '------------------------------------------------------
        If Not initRequest(request) Then
            Return response
        End If

        '----------------------------------------
        '   CHECK PERMISSIONS
        '----------------------------------------
        If Not hasRight("acct_metrics") Then
            Return setResponseAccessDenied()
        End If

        'Add Data to Package for return via ASOBject(to be serialized directly using AMFSeralize.

        'Key Metrics Summary
        data("VALLELOR") = 0
        ' Each metric gets a value key plus Desc, Src and Target keys. Src is preset to "1" and
        ' Desc stays empty until the classification after the queries. These defaults are what the
        ' client receives for any metric whose query never runs.
        data("VALLELORDesc") = ""
        data("VALLELORSrc") = "1"
        data("VALLELORTarget") = ""

        data("VALLELORBillingsFTE") = 0
        data("VALLELORBillingsFTEDesc") = ""
        data("VALLELORBillingsFTESrc") = "1"
        data("VALLELORBillingsFTETarget") = ""

        data("ClientConcentration") = 0
        data("ClientConcentrationDesc") = ""
        data("ClientConcentrationSrc") = "1"
        ' This Target text is appended to the status label in Desc. Its 25% and 35% limits match
        ' the 0.25 and 0.35 comparisons below, so a change to one needs the same change to the
        ' other.
        data("ClientConcentrationTarget") = "target: " & vbCrLf &
            "ok = largest client is 25% or less" & vbCrLf &
            "watch = largest client is 35% or less" & vbCrLf &
            "warning = largest client is greater than 35%"

        data("CollectionPeriodDays") = 0
        data("CollectionPeriodDaysDesc") = ""
        data("CollectionPeriodDaysSrc") = "1"
        ' The code marks red only at 46 or more, so a fractional value such as 45.5 still counts
        ' as within target.
        data("CollectionPeriodDaysTarget") = "target:" & vbCrLf &
            "ok = 45 days or less " & vbCrLf &
            "warning = greater than 45 days"

        data("CurrentRatio") = 0
        data("CurrentRatioDesc") = ""
        data("CurrentRatioSrc") = "1"
        data("CurrentRatioTarget") = "target:" & vbCrLf &
            "ok = minimum 2.0" & vbCrLf &
            "warning = less than 2.0"

        data("DebtAssetRatio") = 0
        data("DebtAssetRatioDesc") = ""
        data("DebtAssetRatioSrc") = "1"
        data("DebtAssetRatioTarget") = "target:" & vbCrLf &
            "ok = 40% or less" & vbCrLf &
            "watch = 60% or less" & vbCrLf &
            "warning = greater than 60%"

        data("EffectiveHourlyRate") = 0
        data("EffectiveHourlyRateDesc") = ""
        data("EffectiveHourlyRateSrc") = "1"
        data("EffectiveHourlyRateTarget") = ""

        data("Equity") = 0
        data("EquityDesc") = ""
        data("EquitySrc") = "1"
        data("EquityTarget") = ""

        data("WorkingCapital") = 0
        data("WorkingCapitalDesc") = ""
        data("WorkingCapitalSrc") = "1"
        data("WorkingCapitalTarget") = ""

        data("FacilityExpense") = 0
        data("FacilityExpenseDesc") = ""
        data("FacilityExpenseSrc") = "1"
        data("FacilityExpenseTarget") = "target:" & vbCrLf &
            "ok = 6% or less" & vbCrLf &
            "warning = greater than 6%"

        data("GrossProfitSales") = 0
        data("GrossProfitSalesDesc") = ""
        data("GrossProfitSalesSrc") = "1"
        data("GrossProfitSalesTarget") = ""

        data("MonthsOfCash") = 0
        data("MonthsOfCashDesc") = ""
        data("MonthsOfCashSrc") = "1"
        ' The three threshold sets here are chosen in code by LargestCientSize, compared against
        ' 36 and 26, not by the ClientConcentration value.
        data("MonthsOfCashTarget") = "target:" & vbCrLf &
            "if client concentration 36% or greater:" & vbCrLf &
            "ok = 4 months or more" & vbCrLf &
            "watch = 3-4 months" & vbCrLf &
            "warning = less than 3 months" & vbCrLf & vbCrLf &
            "if client concentration between 26% and 36% :" & vbCrLf &
            "ok = 3 months or more" & vbCrLf &
            "watch = 2-3 months" & vbCrLf &
            "warning = less than 2 months" & vbCrLf & vbCrLf &
            "if client concentration less than 26% :" & vbCrLf &
            "ok = 2 months or more" & vbCrLf &
            "watch 1-2 months" & vbCrLf &
            "warning = less than 1 month"

        data("MonthlyOverhead") = 0
        data("MonthlyOverheadDesc") = ""
        data("MonthlyOverheadSrc") = "1"
        data("MonthlyOverheadTarget") = ""

        data("OperatingProfit") = 0
        data("OperatingProfitDesc") = ""
        data("OperatingProfitSrc") = "1"
        data("OperatingProfitTarget") = "target:" & vbCrLf &
            "ok = 15% or greater" & vbCrLf &
            "watch = 10%-15%" & vbCrLf &
            "warning = less than 10%"

        data("PaymentPeriodDays") = 0
        data("PaymentPeriodDaysDesc") = ""
        data("PaymentPeriodDaysSrc") = "1"
        data("PaymentPeriodDaysTarget") = "target:" & vbCrLf &
            "ok = 30 days or less" & vbCrLf &
            "warning = greater than 30 days"

        data("SalaryLoad") = 0
        data("SalaryLoadDesc") = ""
        data("SalaryLoadSrc") = "1"
        data("SalaryLoadTarget") = "target:" & vbCrLf &
            "ok = 45% or less" & vbCrLf &
            "warning = greater than 45%"

        ' Has only a value key, with no Desc, Src or Target. It is filled from the
        ' LargestClientSize column of spDBMetricDashboard and serves only to choose the
        ' MonthsOfCash thresholds.
        data("LargestCientSize") = 0

        'Billable Efficiency
        data("BillEfficiency") = 0
        ' BillEfficiency1 to BillEfficiency7 hold the breakdown columns returned alongside the
        ' billable efficiency value. The client reads them by these numbered keys.
        data("BillEfficiency1") = 0
        data("BillEfficiency2") = 0
        data("BillEfficiency3") = 0
        data("BillEfficiency4") = 0
        data("BillEfficiency5") = 0
        data("BillEfficiency6") = 0
        data("BillEfficiency7") = 0

        data("BillEfficiencyDesc") = ""
        data("BillEfficiencySrc") = "1"
        data("BillEfficiencyTarget") = ""

        'Metrics
        Dim WithinTargetRange As String = "Within Target Range" & vbCrLf
        ' Each label ends with vbCrLf so the Target text appended after it starts on a new line.
        ' The paired Src codes are "1" for within target, "2" for caution and "3" for warning.
        Dim WithinTargetRangeSrc As String = "1"

        Dim CautionWatchClosely As String = "Caution - Watch Closely" & vbCrLf
        Dim CautionWatchCloselySrc As String = "2"

        Dim WarningNeedsAttention As String = "Warning - Needs Attention!" & vbCrLf
        Dim WarningNeedsAttentionSrc As String = "3"

        ' Reused for every single-row result below. Each metric's columns are copied out before
        ' the next ExecuteDataRow replaces the row.
        Dim drDB As DataRow

        ' Blank parameters fall back to 2080 full-time hours and to key 0 for GLCompanyKey and
        ' LaborBudgetKey. These values are passed to every procedure that accepts them.
        Dim FullTimeHours As Single = OverrideBlank(parms("FullTimeHours"), 2080)
        Dim GLCompanyKey As Int64 = OverrideBlank(parms("GLCompanyKey"), 0)
        Dim LaborBudgetKey As Int64 = OverrideBlank(parms("LaborBudgetKey"), 0)

        ' All the queries share one Try, so an exception stops every query after it. Keys not yet
        ' filled keep their 0 defaults, and the classification below still runs on them. For
        ' example, if spDBMetricCurrentRatio throws, CurrentRatio stays 0 and shows red.
        ' DebtAssetRatio and later metrics also stay 0.
        Try

            ' dbCommand is shared across every call, so its parameters are cleared before each
            ' procedure. Otherwise the previous procedure's parameters would still be attached.
            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            ' spDBMetricDashboard is the only procedure here that supplies two metrics from one
            ' row. The others each return a MetricVal column.
            drDB = dbCommand.ExecuteDataRow("spDBMetricDashboard")
            data("PaymentPeriodDays") = OverrideNull(drDB("PaymentPeriodDays"), 0, 2)
            data("LargestCientSize") = OverrideNull(drDB("LargestClientSize"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            ' The summary asks for one period, while the loadMetricData helpers default to 12 for
            ' trend tables.
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricMonthsOfCash")
            data("MonthsOfCash") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricMonthlyOverhead")
            data("MonthlyOverhead") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricVALLELORTrend")
            data("VALLELOR") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            ' FullTimeHours and LaborBudgetKey are passed only to the BillingsFTE and
            ' EffectiveHourlyRate procedures. LaborBudgetKey alone also goes to
            ' BillableEfficiency.
            dbCommand.AddParameter("@FullTimeHours", FullTimeHours)
            dbCommand.AddParameter("@LaborBudgetKey", LaborBudgetKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricVALLELORBillingsFTE")
            data("VALLELORBillingsFTE") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricClientConcentration")
            data("ClientConcentration") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricCurrentRatio")
            data("CurrentRatio") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricDebtAssetRatio")
            data("DebtAssetRatio") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@FullTimeHours", FullTimeHours)
            dbCommand.AddParameter("@LaborBudgetKey", LaborBudgetKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricEffectiveHourlyRate")
            data("EffectiveHourlyRate") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricEquity")
            data("Equity") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricWorkingCapital")
            data("WorkingCapital") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricFacilityExpense")
            data("FacilityExpense") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricGrossProfitSalesRatio")
            data("GrossProfitSales") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricOperatingProfit")
            data("OperatingProfit") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            drDB = dbCommand.ExecuteDataRow("spDBMetricSalaryLoad")
            data("SalaryLoad") = OverrideNull(drDB("MetricVal"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@LaborBudgetKey", LaborBudgetKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            ' This procedure returns MetricVal plus breakdown columns. They are all read from this
            ' drDB before the next procedure overwrites it.
            drDB = dbCommand.ExecuteDataRow("spDBMetricBillableEfficiency")
            data("BillEfficiency") = OverrideNull(drDB("MetricVal"), 0, 2)

            data("BillEfficiency1") = OverrideNull(drDB("VALLELOR"), 0, 2)
            data("BillEfficiency2") = OverrideNull(drDB("Markup"), 0, 2)
            data("BillEfficiency3") = OverrideNull(drDB("BillableLabor"), 0, 2)
            data("BillEfficiency4") = OverrideNull(drDB("BillableHours"), 0, 2)
            ' AvgHourlyRate is passed 4 as the third argument, while every other value here gets
            ' 2.
            data("BillEfficiency5") = OverrideNull(drDB("AvgHourlyRate"), 0, 4)
            data("BillEfficiency6") = OverrideNull(drDB("BilledHours"), 0, 2)
            data("BillEfficiency7") = OverrideNull(drDB("AvailableHours"), 0, 2)

            dbCommand.RemoveParameters(False)
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@NbrPeriods", 1)
            dbCommand.AddParameter("@GLCompanyKey", GLCompanyKey)
            dbCommand.AddParameter("@UserKey", userKey)
            ' Runs last in the Try, so any earlier exception leaves CollectionPeriodDays at 0,
            ' which then classifies as green.
            drDB = dbCommand.ExecuteDataRow("spDBMetricCollectionPeriod")
            data("CollectionPeriodDays") = OverrideNull(drDB("MetricVal"), 0, 2)

        Catch ex As Exception
        End Try

        ' Set whether or not the queries succeed. VALLELOR, VALLELORBillingsFTE,
        ' EffectiveHourlyRate, Equity, WorkingCapital, GrossProfitSales, MonthlyOverhead and
        ' BillEfficiency get no band and no Color key of their own below.
        data("NeutralIconColor") = "grayLight"

        'Set Metric Icon Colors
        If data("ClientConcentration") <= 0.25 Then
            ' Three bands on a fraction: up to 0.25 is green, up to 0.35 is yellow, and above that
            ' is red. For example, 0.30 fails the first test and passes the second, so Src becomes
            ' "2" and the color yellow. A default of 0 shows green.
            data("ClientConcentrationDesc") = WithinTargetRange & data("ClientConcentrationTarget")
            data("ClientConcentrationSrc") = WithinTargetRangeSrc
            data("ClientConcentrationColor") = "green"
        ElseIf data("ClientConcentration") <= 0.35 Then
            data("ClientConcentrationDesc") = CautionWatchClosely & data("ClientConcentrationTarget")
            data("ClientConcentrationSrc") = CautionWatchCloselySrc
            data("ClientConcentrationColor") = "yellow"
        Else
            data("ClientConcentrationDesc") = WarningNeedsAttention & data("ClientConcentrationTarget")
            data("ClientConcentrationSrc") = WarningNeedsAttentionSrc
            data("ClientConcentrationColor") = "red"
        End If

        ' Two bands only. 46 or more is red, and anything lower, including 45.5 and a default of
        ' 0, is green.
        If data("CollectionPeriodDays") >= 46 Then
            data("CollectionPeriodDaysDesc") = WarningNeedsAttention & data("CollectionPeriodDaysTarget")
            data("CollectionPeriodDaysSrc") = WarningNeedsAttentionSrc
            data("CollectionPeriodDaysColor") = "red"
        Else
            data("CollectionPeriodDaysDesc") = WithinTargetRange & data("CollectionPeriodDaysTarget")
            data("CollectionPeriodDaysSrc") = WithinTargetRangeSrc
            data("CollectionPeriodDaysColor") = "green"
        End If

        ' Exactly 2.0 counts as green. A ratio of 0 from a null or skipped query is red.
        If data("CurrentRatio") >= 2.0 Then
            data("CurrentRatioDesc") = WithinTargetRange & data("CurrentRatioTarget")
            data("CurrentRatioSrc") = WithinTargetRangeSrc
            data("CurrentRatioColor") = "green"
        Else
            data("CurrentRatioDesc") = WarningNeedsAttention & data("CurrentRatioTarget")
            data("CurrentRatioSrc") = WarningNeedsAttentionSrc
            data("CurrentRatioColor") = "red"
        End If

        ' 0.4 or less is green, 0.4 to 0.6 inclusive is yellow, and above that is red. For
        ' example, 0.6 is yellow and 0.61 is red.
        If data("DebtAssetRatio") <= 0.4 Then
            data("DebtAssetRatioDesc") = WithinTargetRange & data("DebtAssetRatioTarget")
            data("DebtAssetRatioSrc") = WithinTargetRangeSrc
            data("DebtAssetRatioColor") = "green"
        ElseIf data("DebtAssetRatio") <= 0.6 Then
            data("DebtAssetRatioDesc") = CautionWatchClosely & data("DebtAssetRatioTarget")
            data("DebtAssetRatioSrc") = CautionWatchCloselySrc
            data("DebtAssetRatioColor") = "yellow"
        Else
            data("DebtAssetRatioDesc") = WarningNeedsAttention & data("DebtAssetRatioTarget")
            data("DebtAssetRatioSrc") = WarningNeedsAttentionSrc
            data("DebtAssetRatioColor") = "red"
        End If

        ' 0.06 is green and 0.07 is red. There is no caution band for this metric.
        If data("FacilityExpense") <= 0.06 Then
            data("FacilityExpenseDesc") = WithinTargetRange & data("FacilityExpenseTarget")
            data("FacilityExpenseSrc") = WithinTargetRangeSrc
            data("FacilityExpenseColor") = "green"
        Else
            data("FacilityExpenseDesc") = WarningNeedsAttention & data("FacilityExpenseTarget")
            data("FacilityExpenseSrc") = WarningNeedsAttentionSrc
            data("FacilityExpenseColor") = "red"
        End If

        ' The LargestCientSize band picks the MonthsOfCash thresholds. At 36 or more it needs 4
        ' months, from 26 it needs 3, and below 26, including a default of 0, it needs 2. For
        ' example, a size of 30 uses the middle branch.
        If data("LargestCientSize") >= 36 Then

            ' Highest-concentration band: 4 or more months is green, 3 up to 4 is yellow, and
            ' under 3 is red. For example, 3.5 is yellow.
            If data("MonthsOfCash") >= 4 Then
                data("MonthsOfCashDesc") = WithinTargetRange & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WithinTargetRangeSrc
                data("MonthsOfCashColor") = "green"

            ElseIf data("MonthsOfCash") >= 3 Then
                data("MonthsOfCashDesc") = CautionWatchClosely & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = CautionWatchCloselySrc
                data("MonthsOfCashColor") = "yellow"

            Else
                data("MonthsOfCashDesc") = WarningNeedsAttention & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WarningNeedsAttentionSrc
                data("MonthsOfCashColor") = "red"

            End If

        ElseIf data("LargestCientSize") >= 26 Then

            ' Middle band: 3 or more months is green, 2 up to 3 is yellow, and under 2 is red. For
            ' example, 2.5 is yellow.
            If data("MonthsOfCash") >= 3 Then
                data("MonthsOfCashDesc") = WithinTargetRange & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WithinTargetRangeSrc
                data("MonthsOfCashColor") = "green"

            ElseIf data("MonthsOfCash") >= 2 Then
                data("MonthsOfCashDesc") = CautionWatchClosely & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = CautionWatchCloselySrc
                data("MonthsOfCashColor") = "yellow"

            Else
                data("MonthsOfCashDesc") = WarningNeedsAttention & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WarningNeedsAttentionSrc
                data("MonthsOfCashColor") = "red"
            End If

        Else

            ' Lowest band: 2 or more months is green, 1 up to 2 is yellow, and under 1 is red. For
            ' example, 0.5 is red, and so is a default of 0.
            If data("MonthsOfCash") >= 2 Then
                data("MonthsOfCashDesc") = WithinTargetRange & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WithinTargetRangeSrc
                data("MonthsOfCashColor") = "green"

            ElseIf data("MonthsOfCash") >= 1 Then
                data("MonthsOfCashDesc") = CautionWatchClosely & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = CautionWatchCloselySrc
                data("MonthsOfCashColor") = "yellow"

            Else
                data("MonthsOfCashDesc") = WarningNeedsAttention & data("MonthsOfCashTarget")
                data("MonthsOfCashSrc") = WarningNeedsAttentionSrc
                data("MonthsOfCashColor") = "red"

            End If

        End If

        ' 0.15 or more is green, 0.10 up to 0.15 is yellow, and below 0.10 is red. For example,
        ' 0.12 is yellow.
        If data("OperatingProfit") >= 0.15 Then
            data("OperatingProfitDesc") = WithinTargetRange & data("OperatingProfitTarget")
            data("OperatingProfitSrc") = WithinTargetRangeSrc
            data("OperatingProfitColor") = "green"
        ElseIf data("OperatingProfit") >= 0.1 Then
            data("OperatingProfitDesc") = CautionWatchClosely & data("OperatingProfitTarget")
            data("OperatingProfitSrc") = CautionWatchCloselySrc
            data("OperatingProfitColor") = "yellow"
        Else
            data("OperatingProfitDesc") = WarningNeedsAttention & data("OperatingProfitTarget")
            data("OperatingProfitSrc") = WarningNeedsAttentionSrc
            data("OperatingProfitColor") = "red"
        End If

        ' 31 or more days is red. Anything lower is green, so 30.5 is green.
        If data("PaymentPeriodDays") >= 31 Then
            data("PaymentPeriodDaysDesc") = WarningNeedsAttention & data("PaymentPeriodDaysTarget")
            data("PaymentPeriodDaysSrc") = WarningNeedsAttentionSrc
            data("PaymentPeriodDaysColor") = "red"
        Else
            data("PaymentPeriodDaysDesc") = WithinTargetRange & data("PaymentPeriodDaysTarget")
            data("PaymentPeriodDaysSrc") = WithinTargetRangeSrc
            data("PaymentPeriodDaysColor") = "green"
        End If

        ' The only strict comparison in this method. Exactly 0.45 is green and 0.46 is red.
        If data("SalaryLoad") > 0.45 Then
            data("SalaryLoadDesc") = WarningNeedsAttention & data("SalaryLoadTarget")
            data("SalaryLoadSrc") = WarningNeedsAttentionSrc
            data("SalaryLoadColor") = "red"
        Else
            data("SalaryLoadDesc") = WithinTargetRange & data("SalaryLoadTarget")
            data("SalaryLoadSrc") = WithinTargetRangeSrc
            data("SalaryLoadColor") = "green"
        End If

        ' Returns the package with every value, Desc, Src, Target and Color key set above.
        Return setResponse()

    End Function

    ''' <summary>
    ''' Fetches a multi-period table for one metric, chosen by the "metric" parameter. Unlike
    ''' getMetricsMonitorSummary, it adds a result table instead of setting single values.
    ''' </summary>
    Public Function loadMetricData(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        'get request info
        If Not initRequest(request, True, False) Then
            Return response
        End If
        If Not hasRight("acct_metrics") Then
            Return setResponseAccessDenied()
        End If

        Dim dbSession As GALTEVIO.Framework.DBSession

        'do not clear the data on refresh
        If Not loaded("loaded") Then
            ' The schema and user load happen only on the first call. A refresh adds a new table
            ' to the package that already exists.
            packageSetup(data,,,, "metricsDashBoard")
            'need to load user object to get acct transition info
            dbSession = New GALTEVIO.Framework.DBSession()
            dbSession.LoadUser(userKey)
        End If

        ' Matched against the exact strings in the cases below. A blank or unlisted name matches
        ' nothing, so no query runs and the response carries no new table.
        Dim metric As String = OverrideBlank(parms("metric"))
        ' Every helper reads keys from settings, so the request must include a settings object.
        Dim settings As com.TheSilentGroup.Fluorine.ASObject = parms("settings")
        ' Each case calls one helper that runs a single procedure. An exception in a helper is not
        ' caught here, so it leaves this method before setResponse.
        Select Case metric
            Case "vallelor"
                getVALLELOR(settings)
            Case "vallelorBillingsFTE"
                getVallelorBillingsFTE(settings)
            Case "clientConcentration"
                getClientConc(settings)
            Case "collectionPeriod"
                getCollPer(settings)
            Case "currentRatio"
                getCurRatio(settings)
            Case "debtAssetRatio"
                getDebtAsset(settings)
            Case "effectiveHourlyRate"
                getHourlyRate(settings)
            Case "equity"
                getEquity(settings)
            Case "workingCapital"
                getWorkingCapital(settings)
            Case "facilityExpense"
                getFacility(settings)
            Case "grossProfitSales"
                getProfitSales(settings)
            Case "monthlyOverhead"
                getMonthlyOverhead(settings)
            Case "monthsOfCash"
                getMonthsCash(settings)
            Case "operatingProfit"
                getOperProfit(settings)
            Case "paymentPeriod"
                getPaymentPeriod(settings)
            Case "salaryLoad"
                getSalaryLoad(settings)
            Case "billableEfficiency"
                getBillableEfficiency(settings)
        End Select

        Return setResponse()
    End Function

    ''' <summary>
    ''' Each helper defaults numberOfPeriods to 12 and GLCompanyKey to 0. It returns the whole
    ''' procedure result as a table, not just the single value the summary reads.
    ''' </summary>
    Private Sub getVALLELOR(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricVALLELORTrend"))
    End Sub

    Private Sub getVallelorBillingsFTE(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        ' The FullTimeHours default here is the string "2080", whereas the summary uses the Single
        ' value 2080. Both are passed to the same parameter.
        dbCommand.AddParameter("@FullTimeHours", OverrideBlank(settings("FullTimeHours"), "2080"))
        dbCommand.AddParameter("@LaborBudgetKey", OverrideBlank(settings("LaborBudgetKey"), 0))
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricVALLELORBillingsFTE"))
    End Sub

    Private Sub getClientConc(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricClientConcentration"))
    End Sub

    Private Sub getCollPer(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricCollectionPeriod"))
    End Sub

    Private Sub getCurRatio(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricCurrentRatio"))
    End Sub

    Private Sub getDebtAsset(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricDebtAssetRatio"))
    End Sub

    ''' <summary>
    ''' Sends the same parameter set as getVallelorBillingsFTE: FullTimeHours and LaborBudgetKey in
    ''' addition to the usual keys.
    ''' </summary>
    Private Sub getHourlyRate(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@FullTimeHours", OverrideBlank(settings("FullTimeHours"), "2080"))
        dbCommand.AddParameter("@LaborBudgetKey", OverrideBlank(settings("LaborBudgetKey"), 0))
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricEffectiveHourlyRate"))
    End Sub

    Private Sub getEquity(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricEquity"))
    End Sub

    Private Sub getWorkingCapital(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricWorkingCapital"))
    End Sub

    Private Sub getFacility(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricFacilityExpense"))
    End Sub

    Private Sub getProfitSales(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricGrossProfitSalesRatio"))
    End Sub

    Private Sub getMonthlyOverhead(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricMonthlyOverhead"))
    End Sub

    Private Sub getMonthsCash(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricMonthsOfCash"))
    End Sub

    Private Sub getOperProfit(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricOperatingProfit"))
    End Sub

    ''' <summary>
    ''' Calls spDBMetricPaymentPeriod, a procedure the summary never runs. The summary takes
    ''' PaymentPeriodDays from spDBMetricDashboard instead.
    ''' </summary>
    Private Sub getPaymentPeriod(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricPaymentPeriod"))
    End Sub

    Private Sub getSalaryLoad(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricSalaryLoad"))
    End Sub

    ''' <summary>
    ''' Receives LaborBudgetKey but not FullTimeHours, the same as the billable efficiency query in
    ''' the summary.
    ''' </summary>
    Private Sub getBillableEfficiency(settings As com.TheSilentGroup.Fluorine.ASObject)
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@LaborBudgetKey", OverrideBlank(settings("LaborBudgetKey"), 0))
        dbCommand.AddParameter("@NbrPeriods", OverrideBlank(settings("numberOfPeriods"), 12))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricBillableEfficiency"))
    End Sub

    ''' <summary>
    ''' Returns row-level collection data starting at FromDate. It takes no period count, and
    ''' FromDate is converted by DBDateValue with False as its second argument.
    ''' </summary>
    Public Function getDBMetricCollectionPeriodDetail(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        'get request info
        If Not initRequest(request, True, False) Then
            Return response
        End If
        If Not hasRight("acct_metrics") Then
            Return setResponseAccessDenied()
        End If

        ' settings must be present, because FromDate and GLCompanyKey are read from it. A blank
        ' GLCompanyKey becomes 0.
        Dim settings As com.TheSilentGroup.Fluorine.ASObject = parms("settings")
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@FromDate", DBDateValue(settings("FromDate"), False))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricCollectionPeriodDetail"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Same shape as getDBMetricCollectionPeriodDetail, but it runs spDBMetricPaymentPeriodDetail
    ''' and uses the same FromDate and GLCompanyKey handling.
    ''' </summary>
    Public Function getDBMetricPaymentPeriodDetail(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        'get request info
        If Not initRequest(request, True, False) Then
            Return response
        End If
        If Not hasRight("acct_metrics") Then
            Return setResponseAccessDenied()
        End If

        Dim settings As com.TheSilentGroup.Fluorine.ASObject = parms("settings")
        ' The parameters are cleared again here because the shared dbCommand may still hold those
        ' from an earlier call on this handler.
        dbCommand.RemoveParameters(False)
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@FromDate", DBDateValue(settings("FromDate"), False))
        dbCommand.AddParameter("@GLCompanyKey", OverrideBlank(settings("GLCompanyKey"), 0))
        dbCommand.AddParameter("@UserKey", userKey)
        addTable(dbCommand.ExecuteDataTable("spDBMetricPaymentPeriodDetail"))
        Return setResponse()
    End Function

End Class

End Namespace
