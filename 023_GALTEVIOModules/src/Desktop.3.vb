' Builds a business-metrics dashboard summary for a client that exchanges Fluorine ASObject
' values. metricsMonitorSummary first gives every response key in data a default value and an HTML
' target text. It then runs a fixed sequence of stored procedures through d, copying one row's
' columns into data, and finally rates selected metrics against fixed thresholds. Rating writes
' each metric's Desc as a status message followed by its target text, and its Src as "1", "2" or
' "3". initRequest has to succeed before anything else runs, and setResponse builds the value that
' is returned on both the error path and the success path.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports GALTEVIO
Imports GALTEVIO.CBN
Imports GALTEVIO.Content
Imports com.TheSilentGroup.Fluorine
#End Region
Partial Public Class Desktop
 Inherits Framework.RemoteObjectHandler

#Region "Business Metrics"
 ''' <summary>
 ''' Returns the dashboard metrics for the current company and user. Optional request parameters are
 ''' LaborBudgetKey, FullTimeHours and GLCompanyKey; GLCompanyKey is passed to every procedure.
 ''' </summary>
 Public Function metricsMonitorSummary(ByVal request As ASObject) As ASObject
   'PASS IN PARAMETERS
   '-------------------------
   If Not initRequest(request, True, False) Then Return response

   'Returns these variables
   '-------------------------
   data("VALLELOR") = 0
   ' Every key gets a default first, so the response carries the full set even when reads fail.
   ' Src "1" matches OkSrcID, so metrics that are never rated (VALLELOR, Equity, etc.) always report
   ' "1" with an empty Desc.
   data("VALLELORDesc") = ""
   data("VALLELORSrc") = "1"
   ' A Target of "" marks a metric that gets no rating block below. Rated metrics get an HTML
   ' target text instead, which is appended after the status message when Desc is set.
   data("VALLELORTarget") = ""
   data("VALLELORBillingsFTE") = 0
   data("VALLELORBillingsFTEDesc") = ""
   data("VALLELORBillingsFTESrc") = "1"
   data("VALLELORBillingsFTETarget") = ""
   data("ClientConcentration") = 0
   data("ClientConcentrationDesc") = ""
   data("ClientConcentrationSrc") = "1"
   ' Targets use <br> and &nbsp; because Desc is built by plain string concatenation, for example
   ' OkMsgx & this text gives "Within Target Range<br><br>target:<br>ok = ...".
   data("ClientConcentrationTarget") = "target:" & _
    "<br>ok = largest client is 25% or less" & _
    "<br>watch = largest client is 35% or less" & _
    "<br>warning = largest client is greater than 35%"
   data("CollectionPeriodDays") = 0
   data("CollectionPeriodDaysDesc") = ""
   data("CollectionPeriodDaysSrc") = "1"
   data("CollectionPeriodDaysTarget") = "target:" & _
    "<br>ok = 45 days or less" & _
    "<br>warning = greater than 45 days"
   data("CurrentRatio") = 0
   data("CurrentRatioDesc") = ""
   data("CurrentRatioSrc") = "1"
   data("CurrentRatioTarget") = "target:" & _
    "<br>ok = minimum 2.0" & _
    "<br>warning = less than 2.0"
   data("DebtAssetRatio") = 0
   data("DebtAssetRatioDesc") = ""
   data("DebtAssetRatioSrc") = "1"
   data("DebtAssetRatioTarget") = "target:" & _
    "<br>ok = 40% or less" & _
    "<br>watch = 60% or less" & _
    "<br>warning = greater than 60%"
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
   data("FacilityExpenseTarget") = "target:" & _
    "<br>ok = 6% or less" & _
    "<br>warning = greater than 6%"
   data("GrossProfitSales") = 0
   data("GrossProfitSalesDesc") = ""
   data("GrossProfitSalesSrc") = "1"
   data("GrossProfitSalesTarget") = ""
   data("MonthsOfCash") = 0
   data("MonthsOfCashDesc") = ""
   data("MonthsOfCashSrc") = "1"
   ' This text describes bands by client concentration, but the rating code below selects the band
   ' from LargestCientSize, the dashboard procedure's LargestClientSize column, compared against
   ' whole numbers 36 and 26.
   data("MonthsOfCashTarget") = "target:" & _
    "<br>if client concentration 36% or greater" & _
    "<br>&nbsp;&nbsp;ok = 4 months or more" & _
    "<br>&nbsp;&nbsp;watch = 3-4 months" & _
    "<br>&nbsp;&nbsp;warning = less than 3 months" & _
    "<br>client concentration between 26% and 36%" & _
    "<br>&nbsp;&nbsp;ok = 3 months or more" & _
    "<br>&nbsp;&nbsp;watch = 2-3 months" & _
    "<br>&nbsp;&nbsp;warning = less than 2 months" & _
    "<br>client concentration less than 26%" & _
    "<br>&nbsp;&nbsp;ok = 2 months or more" & _
    "<br>&nbsp;&nbsp;watch 1-2 months" & _
    "<br>&nbsp;&nbsp;warning = less than 1 month"
   data("MonthlyOverhead") = 0
   data("MonthlyOverheadDesc") = ""
   data("MonthlyOverheadSrc") = "1"
   data("MonthlyOverheadTarget") = ""
   data("OperatingProfit") = 0
   data("OperatingProfitDesc") = ""
   data("OperatingProfitSrc") = "1"
   data("OperatingProfitTarget") = "target:" & _
    "<br>ok = 15% or greater" & _
    "<br>watch = 10%-15%" & _
    "<br>warning = less than 10%"
   data("PaymentPeriodDays") = 0
   data("PaymentPeriodDaysDesc") = ""
   data("PaymentPeriodDaysSrc") = "1"
   data("PaymentPeriodDaysTarget") = "target:" & _
    "<br>ok = 30 days or less" & _
    "<br>warning = greater than 30 days"
   data("SalaryLoad") = 0
   data("SalaryLoadDesc") = ""
   data("SalaryLoadSrc") = "1"
   data("SalaryLoadTarget") = "target:" & _
    "<br>ok = 45% or less" & _
    "<br>warning = greater than 45%"
   ' The key is spelled LargestCientSize while the column it is read from is LargestClientSize.
   ' The rating code uses the same key spelling, so a rename has to change every use together.
   data("LargestCientSize") = 0
   ' BillEfficiency holds the billable efficiency value, and BillEfficiency1 to BillEfficiency7
   ' hold the breakdown columns returned by the same procedure, in the order they are read below.
   data("BillEfficiency") = 0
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


   ' Each status has a message prefix and a Src code kept as strings. Src is a string default on
   ' every key, so the rating blocks assign these string IDs rather than numbers.
   Dim OkMsgx As String = "Within Target Range<br><br>"
   Dim OkSrcID As String = "1"

   Dim WatchMsgx As String = "Caution - Watch Closely<br><br>"
   Dim WatchSrcID As String = "2"

   Dim WarningMsgx As String = "Warning - Needs Attention!<br><br>"
   Dim WarningSrcID As String = "3"

   Dim dr As DataRow
   ' LBKey falls back to 0 and glCompanyKey to 0 through OverrideBlank. LBKey is sent only to the
   ' VALLELORBillingsFTE and BillableEfficiency procedures.
   Dim LBKey As Long = u.OverrideBlank(parms("LaborBudgetKey"), 0, "")
   ' FTHours falls back to 2080 and is sent only to spDBMetricVALLELORBillingsFTE.
   Dim FTHours As Single = u.OverrideBlank(parms("FullTimeHours"), 2080, "")
   Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0, "")

   ' Any exception stops the remaining reads and is returned as an error, so the zero
   ' defaults of unread metrics are never rated as real values.
   Try

     ' Every block follows the same pattern: clear the parameter list, add this procedure's
     ' parameters, run it for a single row, then copy columns into data. The clear step keeps the
     ' previous procedure's parameters out of the next call.
     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     ' The dashboard procedure is the only call without @NbrPeriods, and the only one that fills
     ' two rated inputs from one row: PaymentPeriodDays and the size used for the months-of-cash
     ' band.
     dr = d.ExecuteDataRow("spDBMetricDashboard")
     ' OverrideNull turns a null column into 0. The third argument is 2 for every column except
     ' AvgHourlyRate, which passes 4.
     data("PaymentPeriodDays") = u.OverrideNull(dr("PaymentPeriodDays"), 0, 2)
     data("LargestCientSize") = u.OverrideNull(dr("LargestClientSize"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     ' Every procedure after the dashboard one receives @NbrPeriods = 1.
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricMonthsOfCash")
     data("MonthsOfCash") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricMonthlyOverhead")
     data("MonthlyOverhead") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricVALLELORTrend")
     data("VALLELOR") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     ' This is the only call that uses the request's FullTimeHours. Together with
     ' spDBMetricBillableEfficiency, it is one of two calls that use the request's LaborBudgetKey.
     d.AddParameter("@FullTimeHours", FTHours, 0, 0)
     d.AddParameter("@LaborBudgetKey", LBKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricVALLELORBillingsFTE")
     data("VALLELORBillingsFTE") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricClientConcentration")
     data("ClientConcentration") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricCurrentRatio")
     data("CurrentRatio") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricDebtAssetRatio")
     data("DebtAssetRatio") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     ' Unlike spDBMetricVALLELORBillingsFTE, this call takes FullTimeHours from GetMSVal and passes
     ' LaborBudgetKey 0. The request's FullTimeHours and LaborBudgetKey parameters have no effect
     ' on EffectiveHourlyRate.
     d.AddParameter("@FullTimeHours", GetMSVal("FullTimeHours", "2080"), 0, 0)
     d.AddParameter("@LaborBudgetKey", 0, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricEffectiveHourlyRate")
     data("EffectiveHourlyRate") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricEquity")
     data("Equity") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricWorkingCapital")
     data("WorkingCapital") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricFacilityExpense")
     data("FacilityExpense") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricGrossProfitSalesRatio")
     data("GrossProfitSales") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricOperatingProfit")
     data("OperatingProfit") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricSalaryLoad")
     data("SalaryLoad") = u.OverrideNull(dr("MetricVal"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     ' Billable efficiency takes the request's LaborBudgetKey but no @FullTimeHours parameter.
     d.AddParameter("@LaborBudgetKey", LBKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     dr = d.ExecuteDataRow("spDBMetricBillableEfficiency")
     ' This single row supplies eight values: the metric itself plus seven breakdown columns
     ' stored in BillEfficiency1 to BillEfficiency7.
     data("BillEfficiency") = u.OverrideNull(dr("MetricVal"), 0, 2)
     data("BillEfficiency1") = u.OverrideNull(dr("VALLELOR"), 0, 2)
     data("BillEfficiency2") = u.OverrideNull(dr("Markup"), 0, 2)
     data("BillEfficiency3") = u.OverrideNull(dr("BillableLabor"), 0, 2)
     data("BillEfficiency4") = u.OverrideNull(dr("BillableHours"), 0, 2)
     data("BillEfficiency5") = u.OverrideNull(dr("AvgHourlyRate"), 0, 4)
     data("BillEfficiency6") = u.OverrideNull(dr("BilledHours"), 0, 2)
     data("BillEfficiency7") = u.OverrideNull(dr("AvailableHours"), 0, 2)

     d.RemoveParameters(False)
     d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
     d.AddParameter("@NbrPeriods", 1, 0, 0)
     d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
     d.AddParameter("@UserKey", userKey, 0, 0)
     ' Collection period is read last. Any earlier failure therefore leaves it at its default of
     ' 0, along with every other metric not yet read.
     dr = d.ExecuteDataRow("spDBMetricCollectionPeriod")
     data("CollectionPeriodDays") = u.OverrideNull(dr("MetricVal"), 0, 2)

   Catch ex As Exception
     ' Only the exception message is recorded. Values already copied into data before the failure
     ' stay there when setResponse is called, and no Desc or Src is changed from its default.
     appendError(ex.Message, "row", "", "")
     Return setResponse()
   End Try

   ' Client concentration is compared as a fraction. For example, 0.30 is above 0.25 but within
   ' 0.35, so Desc becomes "Caution - Watch Closely<br><br>target:..." and Src becomes "2".
   If data("ClientConcentration") <= 0.25 Then
     data("ClientConcentrationDesc") = OkMsgx & data("ClientConcentrationTarget")
     data("ClientConcentrationSrc") = OkSrcID
   ElseIf data("ClientConcentration") <= 0.35 Then
     data("ClientConcentrationDesc") = WatchMsgx & data("ClientConcentrationTarget")
     data("ClientConcentrationSrc") = WatchSrcID
   Else
     data("ClientConcentrationDesc") = WarningMsgx & data("ClientConcentrationTarget")
     data("ClientConcentrationSrc") = WarningSrcID
   End If

   ' Only values of 46 or more are warnings. Anything lower, including 45 and the null-converted
   ' 0, rates OK.
   If data("CollectionPeriodDays") >= 46 Then
     data("CollectionPeriodDaysDesc") = WarningMsgx & data("CollectionPeriodDaysTarget")
     data("CollectionPeriodDaysSrc") = WarningSrcID
   Else
     data("CollectionPeriodDaysDesc") = OkMsgx & data("CollectionPeriodDaysTarget")
     data("CollectionPeriodDaysSrc") = OkSrcID
   End If

   ' The comparison is inclusive, so exactly 2.0 rates OK. A null ratio becomes 0 and rates as a
   ' warning.
   If data("CurrentRatio") >= 2.0 Then
     data("CurrentRatioDesc") = OkMsgx & data("CurrentRatioTarget")
     data("CurrentRatioSrc") = OkSrcID
   Else
     data("CurrentRatioDesc") = WarningMsgx & data("CurrentRatioTarget")
     data("CurrentRatioSrc") = WarningSrcID
   End If

   ' Debt to assets is also a fraction. For example, 0.5 fails the 0.4 test, passes the 0.6 test,
   ' and rates as watch.
   If data("DebtAssetRatio") <= 0.4 Then
     data("DebtAssetRatioDesc") = OkMsgx & data("DebtAssetRatioTarget")
     data("DebtAssetRatioSrc") = OkSrcID
   Else
     If data("DebtAssetRatio") <= 0.6 Then
       data("DebtAssetRatioDesc") = WatchMsgx & data("DebtAssetRatioTarget")
       data("DebtAssetRatioSrc") = WatchSrcID
     Else
       data("DebtAssetRatioDesc") = WarningMsgx & data("DebtAssetRatioTarget")
       data("DebtAssetRatioSrc") = WarningSrcID
     End If
   End If

   ' A value of exactly 0.06 rates OK, while 0.07 rates as a warning. There is no watch band for
   ' this metric.
   If data("FacilityExpense") <= 0.06 Then
     data("FacilityExpenseDesc") = OkMsgx & data("FacilityExpenseTarget")
     data("FacilityExpenseSrc") = OkSrcID
   Else
     data("FacilityExpenseDesc") = WarningMsgx & data("FacilityExpenseTarget")
     data("FacilityExpenseSrc") = WarningSrcID
   End If
   ' Worked example: with LargestCientSize at 30 and MonthsOfCash at 2.5, the size is below 36 and
   ' at least 26, so the middle band applies. 2.5 is under 3 but at least 2, so the rating is
   ' watch with Src "2".
   If data("LargestCientSize") >= 36 Then
     '4 months or more = okay, 3 to 4 months = watch, less than 3 months = warning
     If data("MonthsOfCash") >= 4 Then
       data("MonthsOfCashDesc") = OkMsgx & data("MonthsOfCashTarget")
       data("MonthsOfCashSrc") = OkSrcID
     Else
       If data("MonthsOfCash") >= 3 Then
         data("MonthsOfCashDesc") = WatchMsgx & data("MonthsOfCashTarget")
         data("MonthsOfCashSrc") = WatchSrcID
       Else
         data("MonthsOfCashDesc") = WarningMsgx & data("MonthsOfCashTarget")
         data("MonthsOfCashSrc") = WarningSrcID
       End If
     End If
   Else
     ' Sizes from 26 up to but not including 36 use the middle band. Anything below 26, including
     ' a null size turned into 0, uses the last band.
     If data("LargestCientSize") >= 26 Then
       '3 months or more = okay, 2 to 3 months = watch, less than 2 months = warning
       If data("MonthsOfCash") >= 3 Then
         data("MonthsOfCashDesc") = OkMsgx & data("MonthsOfCashTarget")
         data("MonthsOfCashSrc") = OkSrcID
       Else
         If data("MonthsOfCash") >= 2 Then
           data("MonthsOfCashDesc") = WatchMsgx & data("MonthsOfCashTarget")
           data("MonthsOfCashSrc") = WatchSrcID
         Else
           data("MonthsOfCashDesc") = WarningMsgx & data("MonthsOfCashTarget")
           data("MonthsOfCashSrc") = WarningSrcID
         End If
       End If
     Else
       '2 months or more = okay, 1 to 2 months = watch, less than 1 month = warning
       If data("MonthsOfCash") >= 2 Then
         data("MonthsOfCashDesc") = OkMsgx & data("MonthsOfCashTarget")
         data("MonthsOfCashSrc") = OkSrcID
       Else
         If data("MonthsOfCash") >= 1 Then
           data("MonthsOfCashDesc") = WatchMsgx & data("MonthsOfCashTarget")
           data("MonthsOfCashSrc") = WatchSrcID
         Else
           data("MonthsOfCashDesc") = WarningMsgx & data("MonthsOfCashTarget")
           data("MonthsOfCashSrc") = WarningSrcID
         End If
       End If
     End If
   End If

   ' Operating profit is a fraction. For example, 0.12 is below 0.15 but at least 0.1, so it rates
   ' as watch, and 0.15 itself rates OK.
   If data("OperatingProfit") >= 0.15 Then
     data("OperatingProfitDesc") = OkMsgx & data("OperatingProfitTarget")
     data("OperatingProfitSrc") = OkSrcID
   Else
     If data("OperatingProfit") >= 0.1 Then
       data("OperatingProfitDesc") = WatchMsgx & data("OperatingProfitTarget")
       data("OperatingProfitSrc") = WatchSrcID
     Else
       data("OperatingProfitDesc") = WarningMsgx & data("OperatingProfitTarget")
       data("OperatingProfitSrc") = WarningSrcID
     End If
   End If

   ' Payment period uses the same whole-day cut as collection period: 30 rates OK and 31 or more
   ' rates as a warning.
   If data("PaymentPeriodDays") >= 31 Then
     data("PaymentPeriodDaysDesc") = WarningMsgx & data("PaymentPeriodDaysTarget")
     data("PaymentPeriodDaysSrc") = WarningSrcID
   Else
     data("PaymentPeriodDaysDesc") = OkMsgx & data("PaymentPeriodDaysTarget")
     data("PaymentPeriodDaysSrc") = OkSrcID
   End If

   ' This is the only rating with a strict greater-than test, so exactly 0.45 still rates OK.
   If data("SalaryLoad") > 0.45 Then
     data("SalaryLoadDesc") = WarningMsgx & data("SalaryLoadTarget")
     data("SalaryLoadSrc") = WarningSrcID
   Else
     data("SalaryLoadDesc") = OkMsgx & data("SalaryLoadTarget")
     data("SalaryLoadSrc") = OkSrcID
   End If

   ' This line is reached only when every procedure call succeeded, so every rated metric here has
   ' been assigned a Desc and Src from the values just read.
   Return setResponse()
 End Function

#End Region

End Class
