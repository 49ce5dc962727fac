/*
 * Four tool handlers each turn an argument map into parameters for one stored procedure, run it
 * through the shared dbAccess object, and repackage the returned tables as an ASObject plus
 * display hints for the caller. The first result table holds errors or warnings, and later tables
 * hold the payload at fixed positions. In three of the handlers, a dataset holding no more than
 * that first table counts as failure, and the message comes from its first row. Each handler
 * clears the parameters on dbAccess before adding its own, because that list lives on the shared
 * object between calls. Exceptions inside a handler are logged with a stack trace and returned as
 * an error result. The dashboard handler also runs a second procedure on the same open connection
 * to count pending approvals.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API {
  public partial class MCPHandler : APIBase {
    // ============================================
    // TOOL: get_dashboard
    // Calls spApiAIGetDashboard.
    // ============================================
    private string ToolGetDashboard(object id, ASObject args) {
      try {
        writeToLog("ToolGetDashboard: Method started");

        // Arguments are looked up by key after casting the ASObject to Hashtable, so key names
        // here must match what the caller sends.
        string sAsOfDate = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
        string sGLCompanyID = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
        // Both window lengths are cast to int, with 7 passed as the fallback value, and widened
        // back to long when they become parameters.
        int nPipelineWindowDays = (int)u.OverrideBlank(((Hashtable)args)["pipelineWindowDays"], (long)7, "");
        int nCashCompareDaysBack = (int)u.OverrideBlank(((Hashtable)args)["cashCompareDaysBack"], (long)7, "");
        // The threshold stays a string until it is parsed below, so a bad value can be dropped
        // rather than sent.
        string sLowCashThreshold = u.OverrideBlank(((Hashtable)args)["lowCashThreshold"]);

        writeToLog($"ToolGetDashboard: asOfDate='{sAsOfDate}', glCompanyID='{sGLCompanyID}'");

        // Keep the connection open so the approval probe below can use a temp table.
        dbAccess.AutoCloseConnection = false;
        // Clears whatever parameters the previous call left on the shared dbAccess; without this,
        // names from an earlier tool would be sent to this procedure.
        dbAccess.RemoveParameters(false);
        // The company and user keys come from the handler's own fields rather than from args.
        dbAccess.AddParameter("@CompanyKey", companyKey, 0, 0);
        dbAccess.AddParameter("@UserKey", userKey, 0, 0);
        dbAccess.AddParameter("@AsOfDate", u.DBValue(sAsOfDate), 0, 0);
        dbAccess.AddParameter("@GLCompanyID", u.DBValue(sGLCompanyID), 0, 0);
        dbAccess.AddParameter("@PipelineWindowDays", (long)nPipelineWindowDays, 0, 0);
        dbAccess.AddParameter("@CashCompareDaysBack", (long)nCashCompareDaysBack, 0, 0);
        // A blank or unparseable threshold means @LowCashThreshold is not sent at all; for example
        // "abc" fails TryParse and the parameter is skipped.
        if (sLowCashThreshold.Length > 0) {
          decimal tempDec;
          if (decimal.TryParse(sLowCashThreshold, out tempDec))
            dbAccess.AddParameter("@LowCashThreshold", tempDec, 0, 0);
        }

        // The procedure's tables are read below by position, from errors at index 0 through
        // pipeline at index 9.
        DataSet ds = dbAccess.ExecuteDataset("spApiAIGetDashboard");
        if (ds == null || ds.Tables.Count == 0) {
          // Auto-close has to be restored by hand on this early return, because the finally block
          // that normally restores it has not been reached yet.
          dbAccess.AutoCloseConnection = true;
          return ToolErrorResult(id, "No response from database.");
        }

        // Stays 0 if the probe fails before counting, so the dashboard still returns with an
        // approval count of zero.
        int nApprovalCount = 0;
        // Approval count probe (non-fatal): count rows across every table spAppApprovalGetList returns.
        try {
          dbAccess.RemoveParameters(false);
          // A #-prefixed temp table lasts only for its session, which is why the connection was
          // kept open; the table must exist before spAppApprovalGetList runs on the same
          // connection.
          dbAccess.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)", true);
          dbAccess.RemoveParameters(false);
          dbAccess.AddParameter("@UserKey", userKey, 0, 0);
          DataSet dsApprovals = dbAccess.ExecuteDataset("spAppApprovalGetList");
          if (dsApprovals != null) {
            // Rows from every returned table are summed; tables of 3 and 2 rows give a count of 5.
            foreach (DataTable dt in dsApprovals.Tables)
              nApprovalCount += dt.Rows.Count;
          }
        } catch (Exception exApp) {
          // Only logged; the dashboard carries on with whatever count had built up before the
          // failure.
          writeToLog($"ToolGetDashboard: approval-count probe failed (non-fatal) - {exApp.Message}");
        } finally {
          // Restores auto-close whether the probe succeeded or threw, so the connection is not
          // left open for the next call.
          dbAccess.AutoCloseConnection = true;
        }

        // Positions are fixed by the procedure, and any trailing table that did not come back
        // becomes null instead of raising an index error.
        DataTable dtError = ds.Tables.Count > 0 ? ds.Tables[0] : null;
        DataTable dtMeta = ds.Tables.Count > 1 ? ds.Tables[1] : null;
        DataTable dtCash = ds.Tables.Count > 2 ? ds.Tables[2] : null;
        DataTable dtAR = ds.Tables.Count > 3 ? ds.Tables[3] : null;
        DataTable dtARBuckets = ds.Tables.Count > 4 ? ds.Tables[4] : null;
        DataTable dtTopOverdue = ds.Tables.Count > 5 ? ds.Tables[5] : null;
        DataTable dtAP = ds.Tables.Count > 6 ? ds.Tables[6] : null;
        DataTable dtAPBuckets = ds.Tables.Count > 7 ? ds.Tables[7] : null;
        DataTable dtRevenue = ds.Tables.Count > 8 ? ds.Tables[8] : null;
        DataTable dtPipeline = ds.Tables.Count > 9 ? ds.Tables[9] : null;

        // Fatal: only the error table came back
        if (ds.Tables.Count <= 1) {
          // The first error row's errorMessage column is used, with "Dashboard error." passed as
          // the fallback and also used when the table is empty.
          string err = (dtError != null && dtError.Rows.Count > 0) ? u.OverrideBlank(dtError.Rows[0]["errorMessage"], "Dashboard error.") : "Dashboard error.";
          return ToolErrorResult(id, err);
        }

        // Bucket and top-overdue lists are attached to the AR aggregate row as child arrays; a
        // missing table yields an empty list, so both keys are present.
        ASObject dataArAgg = McpFirstRow(dtAR);
        dataArAgg.Add("buckets", dtARBuckets != null ? McpGetRows(dtARBuckets) : new ArrayList());
        dataArAgg.Add("topOverdue", dtTopOverdue != null ? McpGetRows(dtTopOverdue) : new ArrayList());

        // AP gets bucket totals only and no per-vendor list, matching the render instruction
        // below.
        ASObject dataApAgg = McpFirstRow(dtAP);
        dataApAgg.Add("buckets", dtAPBuckets != null ? McpGetRows(dtAPBuckets) : new ArrayList());

        ASObject oUrgent = new ASObject();
        // The probe's count is nested under "urgent" so the render text can refer to
        // urgent.pendingApprovalCount.
        oUrgent.Add("pendingApprovalCount", nApprovalCount);

        // These keys are the names the instruction text uses, such as cash.totalBalance and
        // ar.buckets; renaming a key means editing that text too.
        ASObject oData = new ASObject();
        oData.Add("meta", McpFirstRow(dtMeta));
        oData.Add("cash", McpFirstRow(dtCash));
        oData.Add("ar", dataArAgg);
        oData.Add("ap", dataApAgg);
        oData.Add("revenue", McpFirstRow(dtRevenue));
        oData.Add("pipeline", McpFirstRow(dtPipeline));
        oData.Add("urgent", oUrgent);

        // On this successful path, rows in the first table are passed on as warnings rather than
        // errors.
        if (dtError != null && dtError.Rows.Count > 0)
          oData.Add("warnings", McpGetRows(dtError));

        // One small header section, plus a long instruction string telling the client how to lay
        // out the brief from the keys built above.
        ASObject oDisplay = makeDetailDisplay(new object[] {
          makeSection("Financial Pulse", new object[] {
            makeField("currency", "Currency"),
            makeField("endDate", "As of", "date")
          })
        }, "Render as a one-page brief, not a JSON dump. Layout: • HEADLINE - 'Cash $X · ▲/▼ $Y WoW' using cash.totalBalance and cash.totalDelta. Color by cash.severity. • AR - 'Open AR $X · $Y overdue (Z invoices)'. Color by ar.severity. Below, render ar.buckets as a single horizontal bar/sparkline showing the five bucket amounts. Then 'Top to chase:' followed by ar.topOverdue rows formatted '{clientName} — ${openAmount} ({daysOverdue} days)'. • AP - 'Owed $X · $Y overdue to pay'. Color by ap.severity. Show ap.buckets totals only (no per-vendor list). • REVENUE - 'MTD $X (▲/▼ Y% vs prior month) · YTD $Z (▲/▼ W% YoY)'. Compute the percentages from priorMtdRevenue / priorYtdRevenue. Color by revenue.severity. • PIPELINE - 'Open: $X total / $Y weighted ({openCount} deals). This {windowDays}d: {newInWindow} new · {closedWonInWindow} won (${closedWonAmountInWindow}).' Color by pipeline.severity. • URGENT - 'You have {urgent.pendingApprovalCount} items waiting for your approval.' Skip the line when count = 0. Close with a 1-sentence #1 PRIORITY: identify the most urgent thing (largest red item, oldest invoice, lowest cash, etc.) and name it specifically. If `warnings[]` is non-empty, append each as a ⚠️ line at the bottom. For drill-in: tell the user 'Run get_ar_aging for the full AR breakdown, get_corporate_pl for the P&L, get_overdue_invoices for the full collections list.'");

        writeToLog("ToolGetDashboard: complete");
        return ToolSuccessResult(id, oData, "Financial dashboard retrieved.", oDisplay);
      } catch (Exception ex) {
        // Exception type, message and stack trace are logged separately; only the message goes
        // back to the caller.
        writeToLog($"ToolGetDashboard: Exception - {ex.GetType().Name}: {ex.Message}");
        writeToLog($"ToolGetDashboard: StackTrace - {ex.StackTrace}");
        return ToolErrorResult(id, $"Internal error: {ex.Message}");
      }
    }

    // ============================================
    // TOOL: get_revenue_by_item
    // ============================================
    private string ToolGetRevenueByItem(object id, ASObject args) {
      try {
        writeToLog("ToolGetRevenueByItem: Method started");

        // Date and filter arguments stay strings and are passed through u.DBValue when they become
        // parameters.
        string sStartDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
        string sEndDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
        string sPriorStartDate = u.OverrideBlank(((Hashtable)args)["priorStartDate"]);
        string sPriorEndDate = u.OverrideBlank(((Hashtable)args)["priorEndDate"]);
        string sAsOfDate = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
        string sClientID = u.OverrideBlank(((Hashtable)args)["clientID"]);
        string sProjectID = u.OverrideBlank(((Hashtable)args)["projectID"]);
        string sGLCompanyID = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
        string sItemType = u.OverrideBlank(((Hashtable)args)["itemType"]);
        string sCurrencyID = u.OverrideBlank(((Hashtable)args)["currencyID"]);
        // The numeric arguments take fallback values of 3 trailing months, comparison flag 1 and a
        // top-N of 50.
        int nTrailingMonths = (int)u.OverrideBlank(((Hashtable)args)["trailingMonths"], (long)3, "");
        int nIncludeComparison = (int)u.OverrideBlank(((Hashtable)args)["includeComparison"], (long)1, "");
        int nTopN = (int)u.OverrideBlank(((Hashtable)args)["topN"], (long)50, "");
        string sMinRevenue = u.OverrideBlank(((Hashtable)args)["minRevenue"]);

        writeToLog($"ToolGetRevenueByItem: window={sStartDate}..{sEndDate}, trailing={nTrailingMonths}, type='{sItemType}'");

        // Cleared first for the same reason as in the other handlers: dbAccess keeps parameters
        // between calls.
        dbAccess.RemoveParameters(false);
        dbAccess.AddParameter("@CompanyKey", companyKey, 0, 0);
        dbAccess.AddParameter("@UserKey", userKey, 0, 0);
        dbAccess.AddParameter("@StartDate", u.DBValue(sStartDate), 0, 0);
        dbAccess.AddParameter("@EndDate", u.DBValue(sEndDate), 0, 0);
        dbAccess.AddParameter("@PriorStartDate", u.DBValue(sPriorStartDate), 0, 0);
        dbAccess.AddParameter("@PriorEndDate", u.DBValue(sPriorEndDate), 0, 0);
        dbAccess.AddParameter("@AsOfDate", u.DBValue(sAsOfDate), 0, 0);
        dbAccess.AddParameter("@TrailingMonths", (long)nTrailingMonths, 0, 0);
        dbAccess.AddParameter("@IncludeComparison", (long)nIncludeComparison, 0, 0);
        dbAccess.AddParameter("@ClientID", u.DBValue(sClientID), 0, 0);
        dbAccess.AddParameter("@ProjectID", u.DBValue(sProjectID), 0, 0);
        dbAccess.AddParameter("@GLCompanyID", u.DBValue(sGLCompanyID), 0, 0);
        dbAccess.AddParameter("@ItemType", u.DBValue(sItemType), 0, 0);
        dbAccess.AddParameter("@TopN", (long)nTopN, 0, 0);
        dbAccess.AddParameter("@CurrencyID", u.DBValue(sCurrencyID), 0, 0);
        // Same parse-or-omit rule as the dashboard threshold; "1,000x" fails TryParse and
        // @MinRevenue is not sent.
        if (sMinRevenue.Length > 0) {
          decimal tempDec;
          if (decimal.TryParse(sMinRevenue, out tempDec))
            dbAccess.AddParameter("@MinRevenue", tempDec, 0, 0);
        }

        DataSet ds = dbAccess.ExecuteDataset("spApiAIGetRevenueByItem");
        if (ds == null || ds.Tables.Count == 0) {
          writeToLog("ToolGetRevenueByItem: No response from database");
          return ToolErrorResult(id, "No response from database.");
        }

        // Indexing table 0 directly is fine here because the check above returned when no tables
        // came back.
        DataTable dtError = ds.Tables[0];

        // Fatal: only Table0 came back
        if (ds.Tables.Count == 1) {
          // The fallback text is used both for a blank errorMessage and for an empty error table.
          string fatal = dtError.Rows.Count > 0 ? u.OverrideBlank(dtError.Rows[0]["errorMessage"], "Revenue by item error.") : "Revenue by item error.";
          writeToLog($"ToolGetRevenueByItem: Fatal error from SP - {fatal}");
          return ToolErrorResult(id, fatal);
        }

        // Meta sits at index 1 and items at index 2; items can still be null if the procedure
        // stopped after meta.
        DataTable dtMeta = ds.Tables.Count > 1 ? ds.Tables[1] : null;
        DataTable dtItems = ds.Tables.Count > 2 ? ds.Tables[2] : null;

        ASObject data = new ASObject();
        // Meta is the first row of the converted list cast to ASObject, or an empty object when
        // the meta table has no rows.
        data.Add("meta", dtMeta != null && dtMeta.Rows.Count > 0 ? (ASObject)McpGetRows(dtMeta)[0] : new ASObject());
        data.Add("items", dtItems != null ? McpGetRows(dtItems) : new ArrayList());
        // Error rows on a successful run are passed on as warnings for the render text to show.
        if (dtError.Rows.Count > 0)
          data.Add("warnings", McpGetRows(dtError));

        // The row count feeds both the log line and the summary; 12 rows give "Revenue by item
        // retrieved — 12 items."
        int nCount = (dtItems != null) ? dtItems.Rows.Count : 0;
        // Header fields come from meta, while the instruction string describes how to render
        // items[] and its per-row flags.
        ASObject display = makeDetailDisplay(new object[] {
          makeSection("Revenue by Item", new object[] {
            makeField("windowStart", "Start", "date"),
            makeField("windowEnd", "End", "date"),
            makeField("currency", "Currency"),
            makeField("totalRevenue", "Total", "currency"),
            makeField("itemCount", "Items"),
            makeField("trailingMonths", "Window (mo)")
          })
        }, "Lead with a one-line summary: '<itemCount> items billed totaling <totalRevenue>' and the prior-period delta if meta.priorTotalRevenue is not null. Then render `items[]` as a ranked table. Columns: # (rank) | Service/Item (itemName) | Type (itemType) | Revenue | % of Total | Δ vs Prior (only if priorRevenue not null on row) | Txns | Projects. Color each row by `severity` and append the flag as a tag: top_seller → '🏆 top', growing → '↑ growing', declining → '↓ declining', slow_mover → '… slow mover'. For invoicedCount + fixedFeeCount: if both > 0, note in small text below the row 'N on invoices, M fixed-fee marked.' Format currency in meta.currency. If meta.priorTotalRevenue is null, omit Δ columns. If `warnings[]` is non-empty, list each with a ⚠️ prefix above the table. If a row has mixedCurrency=true, append '(mixed currencies)' after the item name and exclude its revenue from cross-item sums in any commentary.");

        writeToLog($"ToolGetRevenueByItem: Returning {nCount} items");
        return ToolSuccessResult(id, data, $"Revenue by item retrieved — {nCount} items.", display);
      } catch (Exception ex) {
        writeToLog($"ToolGetRevenueByItem: Exception - {ex.GetType().Name}: {ex.Message}");
        writeToLog($"ToolGetRevenueByItem: StackTrace - {ex.StackTrace}");
        return ToolErrorResult(id, $"Internal error: {ex.Message}");
      }
    }

    // ============================================
    // TOOL: get_cash_forecast
    // ============================================
    private string ToolGetCashForecast(object id, ASObject args) {
      try {
        writeToLog("ToolGetCashForecast: Method started");

        string sAsOfDate = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
        string sGLCompanyID = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
        // The window list and known obligations are passed as raw strings, and only when
        // non-empty; their format is left to the procedure.
        string sWindows = u.OverrideBlank(((Hashtable)args)["windowDays"]);
        string sObligations = u.OverrideBlank(((Hashtable)args)["knownObligations"]);
        string sCurrencyID = u.OverrideBlank(((Hashtable)args)["currencyID"]);
        // The integer arguments take fallback values of a 90-day horizon, 6 months of lag history
        // and post status 1.
        int nHorizonDays = (int)u.OverrideBlank(((Hashtable)args)["horizonDays"], (long)90, "");
        int nLagHistoryMonths = (int)u.OverrideBlank(((Hashtable)args)["lagHistoryMonths"], (long)6, "");
        int nPostStatus = (int)u.OverrideBlank(((Hashtable)args)["postStatus"], (long)1, "");
        string sDelayReceiptsBy = u.OverrideBlank(((Hashtable)args)["delayReceiptsBy"]);
        string sBandPct = u.OverrideBlank(((Hashtable)args)["confidenceBandPct"]);

        writeToLog($"ToolGetCashForecast: asOfDate='{sAsOfDate}', horizon={nHorizonDays}, windows='{sWindows}'");

        dbAccess.RemoveParameters(false);
        dbAccess.AddParameter("@CompanyKey", companyKey, 0, 0);
        dbAccess.AddParameter("@UserKey", userKey, 0, 0);
        dbAccess.AddParameter("@AsOfDate", u.DBValue(sAsOfDate), 0, 0);
        dbAccess.AddParameter("@GLCompanyID", u.DBValue(sGLCompanyID), 0, 0);
        dbAccess.AddParameter("@HorizonDays", (long)nHorizonDays, 0, 0);
        if (sWindows.Length > 0)
          dbAccess.AddParameter("@WindowDays", sWindows, 0, 0);
        // The receipt delay must parse as an int; "5" is sent as 5, while "5.5" fails int parsing
        // and is omitted.
        if (sDelayReceiptsBy.Length > 0) {
          int tempInt;
          if (int.TryParse(sDelayReceiptsBy, out tempInt))
            dbAccess.AddParameter("@DelayReceiptsBy", (long)tempInt, 0, 0);
        }
        dbAccess.AddParameter("@LagHistoryMonths", (long)nLagHistoryMonths, 0, 0);
        if (sObligations.Length > 0)
          dbAccess.AddParameter("@KnownObligations", sObligations, 0, 0);
        // The band percentage parses as decimal, so fractional values such as "12.5" are accepted
        // here.
        if (sBandPct.Length > 0) {
          decimal tempDec;
          if (decimal.TryParse(sBandPct, out tempDec))
            dbAccess.AddParameter("@ConfidenceBandPct", tempDec, 0, 0);
        }
        dbAccess.AddParameter("@PostStatus", (long)nPostStatus, 0, 0);
        dbAccess.AddParameter("@CurrencyID", u.DBValue(sCurrencyID), 0, 0);

        // Tables come back as errors at index 0, then meta, windows and risks at indexes 1 to 3.
        DataSet ds = dbAccess.ExecuteDataset("spApiAIGetCashForecast");
        if (ds == null || ds.Tables.Count == 0) {
          writeToLog("ToolGetCashForecast: No response from database");
          return ToolErrorResult(id, "No response from database.");
        }

        DataTable dtError = ds.Tables[0];

        // Fatal: only Table0 returned
        if (ds.Tables.Count == 1) {
          // The message comes from the first error row, with "Cash forecast error." as the
          // fallback.
          string fatal = dtError.Rows.Count > 0 ? u.OverrideBlank(dtError.Rows[0]["errorMessage"], "Cash forecast error.") : "Cash forecast error.";
          writeToLog($"ToolGetCashForecast: Fatal error from SP - {fatal}");
          return ToolErrorResult(id, fatal);
        }

        DataTable dtMeta = ds.Tables.Count > 1 ? ds.Tables[1] : null;
        DataTable dtWindows = ds.Tables.Count > 2 ? ds.Tables[2] : null;
        DataTable dtRisks = ds.Tables.Count > 3 ? ds.Tables[3] : null;

        ASObject data = new ASObject();
        // Meta becomes a single object; windows and risks become lists, empty when their table is
        // missing.
        data.Add("meta", dtMeta != null && dtMeta.Rows.Count > 0 ? (ASObject)McpGetRows(dtMeta)[0] : new ASObject());
        data.Add("windows", dtWindows != null ? McpGetRows(dtWindows) : new ArrayList());
        data.Add("risks", dtRisks != null ? McpGetRows(dtRisks) : new ArrayList());
        if (dtError.Rows.Count > 0)
          data.Add("warnings", McpGetRows(dtError));

        // Both counts go to the log, but only the window count appears in the summary message.
        int nWindowCount = (dtWindows != null) ? dtWindows.Rows.Count : 0;
        int nRiskCount = (dtRisks != null) ? dtRisks.Rows.Count : 0;
        // Header fields read from meta; the instruction string covers the windows table, the risks
        // list and the severity tags.
        ASObject display = makeDetailDisplay(new object[] {
          makeSection("Cash Forecast", new object[] {
            makeField("asOf", "As of", "date"),
            makeField("currency", "Currency"),
            makeField("startingCash", "Today's Cash", "currency"),
            makeField("horizonDays", "Horizon (d)"),
            makeField("lagAppliedDays", "AR Lag (d)")
          })
        }, "Lead with one line: 'Today's cash $X · forecast horizon N days · AR receipts shifted by Y days (lag)'. Then render `windows[]` as a table. Columns: Window (windowDays + ' days') | Expected In | Expected Out | Known Obligations | Net Δ | Ending Cash | Low Band | High Band. Color each row by `severity` ('red' = negative cash or payroll risk; 'yellow' = tight; 'green' = healthy). Append the flag as a tag: negative_cash → '🔴 NEGATIVE', payroll_risk → '⚠️ PAYROLL RISK', tight → 'TIGHT', healthy → '✓'. Then render `risks[]` as a 'Things to act on' list - each row shows description + amount, colored by severity. Maximum 8 entries. If any window has severity='red', open with a 1-sentence alarm: 'Action needed: <description of the worst window>'. Note that AR lag is a simple global average - for a customer-by-customer model, use the standalone forecasting tools (TODO). If `warnings[]` is non-empty, list each with a ⚠️ prefix above the table. Remind: 'This is a projection based on due dates + observed payment lag. It's not a substitute for the cash position — run get_cash_position for the actual balance.'");

        writeToLog($"ToolGetCashForecast: Returning {nWindowCount} windows + {nRiskCount} risks");
        return ToolSuccessResult(id, data, $"Cash forecast retrieved — {nWindowCount} windows.", display);
      } catch (Exception ex) {
        writeToLog($"ToolGetCashForecast: Exception - {ex.GetType().Name}: {ex.Message}");
        writeToLog($"ToolGetCashForecast: StackTrace - {ex.StackTrace}");
        return ToolErrorResult(id, $"Internal error: {ex.Message}");
      }
    }

    // =========================================
    // TOOL: BILLING STATUS
    // =========================================
    private string ToolGetBillingStatus(object id, ASObject args) {
      try {
        writeToLog("ToolGetBillingStatus: Method started");

        // Client and invoice number are free-form filters; openOnly takes 1 as its fallback and is
        // sent as a long.
        string sClient = u.OverrideBlank(((Hashtable)args)["client"]);
        string sInvoiceNumber = u.OverrideBlank(((Hashtable)args)["invoiceNumber"]);
        string sAsOfDate = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
        int nOpenOnly = (int)u.OverrideBlank(((Hashtable)args)["openOnly"], (long)1, "");

        writeToLog($"ToolGetBillingStatus: Parameters - client='{sClient}', invoiceNumber='{sInvoiceNumber}', asOfDate='{sAsOfDate}', openOnly={nOpenOnly}");

        dbAccess.RemoveParameters(false);
        dbAccess.AddParameter("@CompanyKey", companyKey, 0, 0);
        dbAccess.AddParameter("@UserKey", userKey, 0, 0);
        dbAccess.AddParameter("@Client", u.DBValue(sClient), 0, 0);
        dbAccess.AddParameter("@InvoiceNumber", u.DBValue(sInvoiceNumber), 0, 0);
        dbAccess.AddParameter("@AsOfDate", u.DBValue(sAsOfDate), 0, 0);
        dbAccess.AddParameter("@OpenOnly", (long)nOpenOnly, 0, 0);

        writeToLog($"ToolGetBillingStatus: Executing spApiAIBillingStatus");
        DataSet ds = dbAccess.ExecuteDataset("spApiAIBillingStatus");
        // Logs 0 tables when ds is null, because of the null-conditional and null-coalescing
        // operators.
        writeToLog($"ToolGetBillingStatus: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables");

        if (ds == null || ds.Tables.Count == 0) {
          writeToLog("ToolGetBillingStatus: No response from database");
          return ToolErrorResult(id, "No response from database.");
        }

        DataTable dtError = ds.Tables[0];
        // Unlike the other handlers, the error check goes through AItableErrorsExist, and the
        // message is built by getCombinedErrorMessage.
        if (AItableErrorsExist(dtError)) {
          string syserr = getCombinedErrorMessage("Billing status error.");
          writeToLog($"ToolGetBillingStatus: Error in result table - {syserr}");
          return ToolErrorResult(id, syserr);
        }

        // The invoices come from table 1 when it exists; with a single table, that table is read
        // as the invoice list.
        DataTable dtINV = (ds.Tables.Count > 1) ? ds.Tables[1] : dtError;
        int nCount = dtINV?.Rows.Count ?? 0;
        writeToLog($"ToolGetBillingStatus: Invoice table has {nCount} rows");

        // No matching invoices is reported as an error rather than as an empty success.
        if (dtINV == null || dtINV.Rows.Count == 0) {
          writeToLog("ToolGetBillingStatus: No invoices found");
          return ToolErrorResult(id, "No invoices found matching the provided filters.");
        }

        ASObject data = new ASObject();
        data.Add("invoices", McpGetRows(dtINV));

        // Warnings are added only when a separate invoice table exists, so table 0 is never
        // reported both as invoices and as warnings.
        if (ds.Tables.Count > 1 && dtError.Rows.Count > 0) {
          writeToLog($"ToolGetBillingStatus: Adding {dtError.Rows.Count} warnings");
          data.Add("warnings", McpGetRows(dtError));
        }

        // Rows are grouped by clientName; the first column has no field key and is built from the
        // "{invoiceNumber}" template.
        ASObject display = makeListDisplay(
          "clientName",
          "Show '### {clientName}' as a heading.",
          new object[] {
            makeColumn(null, "Invoice", "{invoiceNumber}"),
            makeColumn("invoiceDate", "Date"),
            makeColumn("dueDate", "Due"),
            makeColumn("invoiceTotal", "Total", null, "currency"),
            makeColumn("amountPaid", "Paid", null, "currency"),
            makeColumn("balanceDue", "Balance", null, "currency"),
            makeColumn("status", "Status"),
            makeColumn("daysPastDue", "Days Past Due")
          },
          null,
          "Group invoices by client name. Under each client, render a table showing invoice details. Format currency fields as $#,##0. Highlight invoices with daysPastDue > 0."
        );

        // nCount was taken before the empty check, so here it equals the number of invoice rows
        // returned.
        writeToLog($"ToolGetBillingStatus: Returning {nCount} invoices");
        return ToolSuccessResult(id, data, "Billing status retrieved successfully.", display);
      } catch (Exception ex) {
        writeToLog($"ToolGetBillingStatus: Exception - {ex.GetType().Name}: {ex.Message}");
        writeToLog($"ToolGetBillingStatus: StackTrace - {ex.StackTrace}");
        return ToolErrorResult(id, $"Internal error: {ex.Message}");
      }
    }

  }
}
