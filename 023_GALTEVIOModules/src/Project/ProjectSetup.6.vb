' Serves project-setup requests from a remote client and builds a per-project financial snapshot.
' The three request handlers first call initRequest and return the inherited response unchanged
' when it fails. Otherwise they build SQL text from values in parms and companyKey, run it on the
' shared d object, and add the rows to response under the name "table". getSnapshot takes its keys
' as arguments rather than a request, reads per-user settings, calls a stored procedure and fills
' an ASObject with rounded amounts. Its percentages come from Percentage, which every "Percent"
' key in the snapshot goes through.
Imports GALTEVIO.Framework
Imports System.Data
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace Project
    Partial Public Class ProjectSetup
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Get Templates"
        ''' <summary>
        ''' Lists the template projects of the caller's company, as ProjectKey, ProjectNumber and a
        ''' display label.
        ''' </summary>
        Function loadTemplates(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim f As New Framework.Functions

            ' The requested GL company only matters when the RestrictToGLCompany preference is on;
            ' otherwise it is read but never used in the query.
            Dim lGLCompanyKey As Int64 = u.OverrideBlank((parms("GLCompanyKey")), 0, "")

            Dim sSQLread As String = ""

            ' ISNULL on each half keeps the label from becoming NULL, so a template numbered P100
            ' with no name still gets the label "P100-".
            sSQLread = "SELECT ProjectKey, ProjectNumber, ISNULL(ProjectNumber, '') + '-' + ISNULL(ProjectName, '') AS LabelValue"
            sSQLread &= " FROM tProject (nolock)"
            sSQLread &= " WHERE CompanyKey = " & companyKey
            sSQLread &= " AND Template = 1"
            ' When the company preference equals 1, only templates with no GL company (NULL or 0)
            ' or with the requested one are kept; for a request with GLCompanyKey 5, templates
            ' tied to GL company 7 are dropped.
            If u.OverrideBlank((f.GetPreference(companyKey, "RestrictToGLCompany")), 0, "") = 1 Then
                sSQLread &= " AND (ISNULL(GLCompanyKey, 0) = 0 OR GLCompanyKey = " & lGLCompanyKey & " ) "
            End If
            sSQLread &= " ORDER BY ProjectNumber"

            d.RemoveParameters(False)
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQLread)

            addTable(dt, "table", "")

            Return response
        End Function
        ''' <summary>
        ''' Returns every vUserName row whose CompanyKey equals the ClientKey sent in the request,
        ''' so the client key is matched against the company column of that view.
        ''' </summary>
        Function getClientContacts(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim lKey As Int64 = u.OverrideBlank(parms("ClientKey"))
            Dim sSQLread As String = ""

            sSQLread = "SELECT * FROM vUserName (nolock) WHERE CompanyKey = " & lKey
            d.RemoveParameters(False)
            Dim dt2 As DataTable = d.ExecuteDataTable(CommandType.Text, sSQLread)
            addTable(dt2, "table", "")

            Return response

        End Function
        ''' <summary>
        ''' Returns the vListing_Estimate rows of one project, selected by the ProjectKey sent in
        ''' the request.
        ''' </summary>
        Function getEstimates(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim lKey As Int64 = u.OverrideBlank(parms("ProjectKey"))
            Dim sSQLread As String = ""

            sSQLread = "select * from vListing_Estimate (nolock) Where ProjectKey = " & lKey
            d.RemoveParameters(False)
            Dim dt2 As DataTable = d.ExecuteDataTable(CommandType.Text, sSQLread)
            addTable(dt2, "table", "")

            Return response

        End Function

        ''' <summary>
        ''' Builds the snapshot for one project as flat keys grouped by prefix: hour, amt, bill,
        ''' est, wip, act and wo. Money and hour values are rounded to 2 places and each "Percent"
        ''' key comes from Percentage. The user's session settings decide which transactions and
        ''' taxes the stored procedure includes and how the realized hourly rate is figured.
        ''' </summary>
        Function getSnapshot(lProjectKey As Int64, lUserKey As Int64) As ASObject
            Dim snapshot As New ASObject
            Dim dbsession As New DBSession
            ' The session is loaded for the given user, so the snapshot follows that user's
            ' settings, not the settings of whoever sent the request.
            dbsession.Load("user", lUserKey, False)

            '  read in session variables.
            Dim iIncludeUnApprovedTransactions As Short = u.OverrideBlank(dbsession.Session("IncludeUnapprovedTransactions"), 1, "")
            Dim iIncludeSalesTaxes As Short = u.OverrideBlank(dbsession.Session("snap_includesalestaxes"), 1, "")
            Dim iAllocateBy As Short = u.OverrideBlank(dbsession.Session("snap_allocateby"), 3, "")
            ' Unlike the other three settings, the rate method is not passed to the stored
            ' procedure; it only picks the numerator of the realized hourly rate further down.
            Dim iRateCalcMethod As Short = u.OverrideBlank(dbsession.Session("snap_ratecalcmethod"), 1, "")

            ' dWIPTotal is used twice: first for the unbilled total, then for the write-off total.
            Dim dWIPTotal As Double = 0
            Dim dNetAgencyIncome As Double = 0

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
            d.AddParameter("@IncludeUnapprovedTrans", iIncludeUnApprovedTransactions, 0, 0)
            d.AddParameter("@IncludeSalesTaxes", iIncludeSalesTaxes, 0, 0)
            d.AddParameter("@AllocateBy", iAllocateBy, 0, 0)

            ' Only the first row is used; the procedure's columns below are read by name, so
            ' renaming a column there breaks this method at run time.
            Dim drProject As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "spProjectSnapshotFromRollup")
            ' With no row the method returns an empty ASObject, and the client gets none of the
            ' keys.
            If d.Populated Then
                ' Budgeted/Actual Avg Hourly Rates are calculated to match the Project Financials grid
                Dim dBudgetHours As Double = drProject("BudgetHours")
                ' These columns are read straight into Double, while most later columns are read
                ' through u.OverrideNull with 0.
                Dim dAccrualLaborBudget As Double = drProject("BudgetLaborGross")
                Dim dOriginalBudget As Double = drProject("OriginalTotalBudget")
                Dim dCOBudget As Double = drProject("COTotalBudget")
                Dim dCurrentBudget As Double = drProject("CurrentTotalBudget")
                Dim dActualHours As Double = drProject("ActualHours")
                Dim dBilledLaborAmt As Double = drProject("LaborBilled")
                Dim dAccrualNetLabor As Double = drProject("LaborNet")
                Dim dAccrualIncomeAcctTotal As Double = drProject("LaborIncomeAccountTotal")
                ' Total billed counts open advance billings too: 8000 billed plus 2000 open
                ' advance gives 10000.
                Dim dAccrualTotalBilled As Double = drProject("BilledAmount") + drProject("AdvanceBilledOpen")
                Dim dProjectedAvgHourlyRate As Double = 0
                Dim dRealizedAvgHourlyRate As Double = 0
                Dim dActualAvgHourlyCost As Double = 0
                Dim dActualAvgHourlyMargin As Double = 0
                ' Projected rate is budgeted gross labor per budgeted hour; 12000 over 100 hours
                ' gives 120. With no budgeted hours it stays 0.
                If dBudgetHours <> 0 Then
                    dProjectedAvgHourlyRate = dAccrualLaborBudget / dBudgetHours
                End If
                ' The rate method picks the numerator. 1 uses billed labor, 2 uses total billed
                ' including open advances, and 3 uses the labor income account total. Any other
                ' value leaves the realized rate at 0. Example: 40 hours with 4000 billed labor
                ' under method 1 gives 100.
                If dActualHours <> 0 Then
                    If iRateCalcMethod = 1 Then dRealizedAvgHourlyRate = dBilledLaborAmt / dActualHours
                    If iRateCalcMethod = 2 Then dRealizedAvgHourlyRate = dAccrualTotalBilled / dActualHours
                    If iRateCalcMethod = 3 Then dRealizedAvgHourlyRate = dAccrualIncomeAcctTotal / dActualHours
                    dActualAvgHourlyCost = dAccrualNetLabor / dActualHours
                    ' Margin is realized rate minus net labor cost per hour; with 2400 net labor
                    ' over 40 hours, cost is 60 and margin is 100 - 60 = 40. Under an unknown rate
                    ' method the margin is simply minus the cost.
                    dActualAvgHourlyMargin = dRealizedAvgHourlyRate - dActualAvgHourlyCost
                End If
                snapshot("hourBudgetHours") = Math.Round(dBudgetHours, 2)
                snapshot("hourActualHours") = Math.Round(dActualHours, 2)
                snapshot("hourRemainingHours") = Math.Round(dBudgetHours - dActualHours, 2)
                ' Taking a value against itself gives 100 whenever the base is non-zero, so the
                ' budget row always reads 100%.
                snapshot("hourBudgetHoursPercent") = Percentage(dBudgetHours, dBudgetHours)
                snapshot("hourActualHoursPercent") = Percentage(dActualHours, dBudgetHours)
                snapshot("hourRemainingHoursPercent") = Percentage(dBudgetHours - dActualHours, dBudgetHours)
                snapshot("hourProjectedAvgHourlyRate") = Math.Round(dProjectedAvgHourlyRate, 2)
                snapshot("hourRealizedAvgHourlyRate") = Math.Round(dRealizedAvgHourlyRate, 2)
                snapshot("amtOriginalTotalBudget") = Math.Round(dOriginalBudget, 2)
                snapshot("amtCOTotalBudget") = Math.Round(dCOBudget, 2)
                snapshot("amtCurrentTotalBudget") = Math.Round(dCurrentBudget, 2)
                ' Actual billable is gross labor plus gross inside and outside costs, and
                ' remaining budget is the current budget minus that sum.
                Dim dTotalActualAndPending As Double = drProject("LaborGross") + drProject("InsideCostsGross") + drProject("OutsideCostsGross")
                snapshot("amtTotalActualBillable") = Math.Round(dTotalActualAndPending, 2)
                snapshot("amtRemainingBudget") = Math.Round(dCurrentBudget - dTotalActualAndPending, 2)
                snapshot("amtOriginalTotalBudgetPercent") = Percentage(dOriginalBudget, dOriginalBudget)
                snapshot("amtCOTotalBudgetPercent") = Percentage(dCOBudget, dCOBudget)
                ' Despite the key name, this is the actual-and-pending total as a share of the
                ' current budget: 6000 of 20000 gives 30.
                snapshot("amtCurrentTotalBudgetPercent") = Percentage(dTotalActualAndPending, dCurrentBudget)
                snapshot("amtRemainingBudgetPercent") = Percentage(dCurrentBudget - dTotalActualAndPending, dCurrentBudget)
                snapshot("billAdvanceBilledOpen") = u.OverrideNull(drProject("AdvanceBilledOpen"), 0, 2)
                snapshot("billBilledAmount") = u.OverrideNull(drProject("BilledAmount"), 0, 2)
                snapshot("billTotalBilled") = Math.Round(dAccrualTotalBilled, 2)
                snapshot("billToBillRemaining") = Math.Round(dCurrentBudget - dAccrualTotalBilled, 2)
                snapshot("billAdvanceBilledOpenPercent") = Percentage(drProject("AdvanceBilledOpen"), dCurrentBudget)
                snapshot("billBilledAmountPercent") = Percentage(drProject("BilledAmount"), dCurrentBudget)
                snapshot("billTotalBilledPercent") = Percentage(dAccrualTotalBilled, dCurrentBudget)
                snapshot("billToBillRemainingPercent") = Percentage(dCurrentBudget - dAccrualTotalBilled, dCurrentBudget)
                snapshot("estHours") = u.OverrideNull(drProject("eHours"), 0, 2)
                snapshot("estLaborGross") = u.OverrideNull(drProject("eLaborGross"), 0, 2)
                snapshot("estContingencyTotal") = u.OverrideNull(drProject("eContingencyTotal"), 0, 2)
                snapshot("estExpenseGross") = u.OverrideNull(drProject("eExpenseGross"), 0, 2)
                snapshot("estEstimateTotal") = u.OverrideNull(drProject("eEstimateTotal"), 0, 2)
                snapshot("estExpenseNet") = u.OverrideNull(drProject("eExpenseNet"), 0, 2)
                snapshot("estProfitGross") = u.OverrideNull(drProject("eProfitGross"), 0, 2)
                snapshot("estProfitGrossPercent") = u.OverrideNull(drProject("eProfitGrossPercent"), 0, 2)
                snapshot("estLaborNet") = u.OverrideNull(drProject("eLaborNet"), 0, 2)
                snapshot("estProfitNet") = u.OverrideNull(drProject("eProfitNet"), 0, 2)
                snapshot("estProfitNetPercent") = u.OverrideNull(drProject("eProfitNetPercent"), 0, 2)
                snapshot("estTaxableTotal") = u.OverrideNull(drProject("eTaxableTotal"), 0, 2)
                snapshot("estTotalWithTax") = u.OverrideNull(drProject("eTotalWithTax"), 0, 2)
                snapshot("estHourlyMargin") = u.OverrideNull(drProject("eHourlyMargin"), 0, 2)
                ' The four unbilled amounts are stored with 2 decimals, but the total below is
                ' summed from the same columns read with 3.
                snapshot("wipLabor") = u.OverrideNull(drProject("LaborUnbilled"), 0, 2)
                snapshot("wipInsideCosts") = u.OverrideNull(drProject("InsideCostsUnbilled"), 0, 2)
                snapshot("wipOutsideProductionCosts") = u.OverrideNull(drProject("OutsideProductionCostsUnbilled"), 0, 2)
                snapshot("wipOutsideMediaCosts") = u.OverrideNull(drProject("OutsideMediaCostsUnbilled"), 0, 2)
                dWIPTotal = u.OverrideNull(drProject("LaborUnbilled"), 0, 3)
                dWIPTotal += u.OverrideNull(drProject("InsideCostsUnbilled"), 0, 3)
                dWIPTotal += u.OverrideNull(drProject("OutsideProductionCostsUnbilled"), 0, 3)
                dWIPTotal += u.OverrideNull(drProject("OutsideMediaCostsUnbilled"), 0, 3)
                ' wipTotal must be stored before dWIPTotal is reused for write-offs, or the
                ' unbilled total would be lost.
                snapshot("wipTotal") = Math.Round(dWIPTotal, 2)
                snapshot("actRevenue") = u.OverrideNull(drProject("Revenue"), 0, 2)
                snapshot("actOutsideCosts") = u.OverrideNull(drProject("OutsideCosts"), 0, 2)
                snapshot("actVALLELOR") = u.OverrideNull(drProject("VALLELOR"), 0, 2)
                snapshot("actDirectExpenses") = u.OverrideNull(drProject("ExpensesDirect"), 0, 2)
                snapshot("actInsideExpenseCost") = u.OverrideNull(drProject("InsideCostsNetApproved"), 0, 2)
                snapshot("actInsideLaborCost") = u.OverrideNull(drProject("LaborNetApproved"), 0, 2)
                snapshot("actOperatingProfit") = u.OverrideNull(drProject("OperatingProfit"), 0, 2)
                snapshot("actOtherIncome") = u.OverrideNull(drProject("OtherIncome"), 0, 2)
                snapshot("actOtherExpense") = u.OverrideNull(drProject("OtherExpense"), 0, 2)
                snapshot("actNetProfit") = u.OverrideNull(drProject("NetProfit"), 0, 2)
                snapshot("actRealizedAvgHourlyRate") = Math.Round(dRealizedAvgHourlyRate, 2)
                snapshot("actRealizedAvgHourlyCost") = Math.Round(dActualAvgHourlyCost, 2)
                snapshot("actRealizedAvgHourlyMargin") = Math.Round(dActualAvgHourlyMargin, 2)
                ' Revenue is the base for every act percentage, so each cost and profit line is
                ' shown as a share of revenue.
                dNetAgencyIncome = drProject("Revenue")
                snapshot("actRevenuePercent") = Percentage(dNetAgencyIncome, dNetAgencyIncome)
                snapshot("actOutsideCostsPercent") = Percentage(drProject("OutsideCosts"), dNetAgencyIncome)
                snapshot("actVALLELORPercent") = Percentage(drProject("VALLELOR"), dNetAgencyIncome)
                snapshot("actDirectExpensesPercent") = Percentage(drProject("ExpensesDirect"), dNetAgencyIncome)
                snapshot("actInsideExpenseCostPercent") = Percentage(drProject("InsideCostsNetApproved"), dNetAgencyIncome)
                snapshot("actInsideLaborCostPercent") = Percentage(drProject("LaborNetApproved"), dNetAgencyIncome)
                snapshot("actOtherIncomePercent") = Percentage(drProject("OtherIncome"), dNetAgencyIncome)
                snapshot("actOtherExpensePercent") = Percentage(drProject("OtherExpense"), dNetAgencyIncome)
                snapshot("actNetProfitPercent") = Percentage(drProject("NetProfit"), dNetAgencyIncome)
                snapshot("woLaborWriteOff") = u.OverrideNull(drProject("LaborWriteOff"), 0, 2)
                snapshot("woInsideCostsWriteOff") = u.OverrideNull(drProject("InsideCostsWriteOff"), 0, 2)
                snapshot("woOutsideCostsWriteOff") = u.OverrideNull(drProject("OutsideCostsWriteOff"), 0, 2)
                ' From here dWIPTotal holds the write-off total, which is the base for each wo
                ' percentage; 300 labor plus 100 inside costs gives 400, so labor shows 75.
                dWIPTotal = u.OverrideNull(drProject("LaborWriteOff"), 0, 3)
                dWIPTotal += u.OverrideNull(drProject("InsideCostsWriteOff"), 0, 3)
                dWIPTotal += u.OverrideNull(drProject("OutsideCostsWriteOff"), 0, 3)
                snapshot("woTotalWriteOff") = Math.Round(dWIPTotal, 2)
                snapshot("woTotalWriteOffPercent") = Percentage(dWIPTotal, dWIPTotal)
                snapshot("woLaborWriteOffPercent") = Percentage(drProject("LaborWriteOff"), dWIPTotal)
                snapshot("woInsideCostsWriteOffPercent") = Percentage(drProject("InsideCostsWriteOff"), dWIPTotal)
                snapshot("woOutsideCostsWriteOffPercent") = Percentage(drProject("OutsideCostsWriteOff"), dWIPTotal)
            End If ' check if project has a row.
            Return snapshot
        End Function
        ''' <summary>
        ''' Turns Value1 over Value2 into a percent rounded to DecimalPlaces (2 by default), using
        ''' u.SafeDiv with 0.0 as its third argument for the division.
        ''' </summary>
        Function Percentage(Value1 As Double, Value2 As Double, _
                            Optional DecimalPlaces As Short = 2) As Double
            Dim dResult As Decimal = u.SafeDiv(Value1, Value2, 0.0)
            ' Math.Round on a Decimal rounds halves to even by default, so 12.345 becomes 12.34,
            ' not 12.35.
            dResult = Math.Round(dResult * 100, DecimalPlaces)
            ' When both inputs are negative the quotient comes out positive, and this flips it
            ' back: -50 over -200 gives 25, which is returned as -25.
            If Value1 < 0 And Value2 < 0 Then dResult = dResult * -1
            Return dResult
        End Function
#End Region
    End Class
End Namespace
