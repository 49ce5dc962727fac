/*
 * Serves a read-only billing-status lookup. GET requests whose action segment is billingstatus go
 * to executeGetBillingStatus, which reads optional query filters and calls the
 * spApiAIBillingStatus stored procedure with the caller's company and user keys. It writes the
 * invoices, plus any warnings, into the shared data response. Every other action or HTTP verb ends
 * in responseInvalid. Failures are reported through appendError with an HTTP-style status code
 * instead of being thrown to the caller.
 */
using System;
using System.Data;
using System.Web;


namespace WJAPI.API
{
    /// <summary>
    /// AIAccounting API - Provides access to accounting and billing status operations
    /// </summary>
    public class AIAccounting : APIBase
    {
        public AIAccounting(string path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            // The trailing slash is trimmed first so "…/billingstatus/" still matches. With a
            // leading slash the first split element is empty, so index 4 is the fifth element.
            // Paths with fewer than five elements fall to the default branch. ToLower makes the
            // action match case-insensitive.
            string[] parts = path.TrimEnd('/').Split('/');
            string action = parts.Length >= 5 ? parts[4].ToLower() : "";

            switch (action)
            {
                case "billingstatus":
                    executeGetBillingStatus();
                    break;
                default:
                    responseInvalid();
                    break;
            }
        }

        /// <summary>
        /// POST, PUT and DELETE are not offered by this resource and all answer with the
        /// invalid-request response.
        /// </summary>
        public override void postHandler()
        {
            responseInvalid();
        }

        public override void putHandler()
        {
            responseInvalid();
        }

        public override void deleteHandler()
        {
            responseInvalid();
        }

        private void executeGetBillingStatus()
        {
            try
            {
                writeToLog("executeGetBillingStatus: Method started");
                writeToLog(String.Format("executeGetBillingStatus: Full QueryString = {0}", request.QueryString));

                // Extract parameters
                string client = u.OverrideBlank(request.QueryString["client"]);
                string invoiceNumber = u.OverrideBlank(request.QueryString["invoiceNumber"]);
                string asOfDate = u.OverrideBlank(request.QueryString["asOfDate"]);
                int openOnly = (int)u.OverrideBlank(request.QueryString["openOnly"], 1, "");

                writeToLog(String.Format("executeGetBillingStatus: Parameters - CompanyKey={0}, UserKey={1}, client='{2}', invoiceNumber='{3}', asOfDate='{4}', openOnly={5}",
                    companyKey, userKey, client, invoiceNumber, asOfDate, openOnly));

                // The parameter list is cleared first so that only this call's values reach the
                // procedure.
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);

                // The text filters are added only when non-empty, so a blank or absent query value
                // leaves that parameter out of the call entirely.
                if (client.Length > 0) d.AddParameter("@Client", client);
                if (invoiceNumber.Length > 0) d.AddParameter("@InvoiceNumber", invoiceNumber);
                if (asOfDate.Length > 0) d.AddParameter("@AsOfDate", asOfDate);
                // Unlike the text filters, openOnly is always sent.
                d.AddParameter("@OpenOnly", openOnly);

                writeToLog("executeGetBillingStatus: Executing spApiAIBillingStatus");

                DataSet ds = d.ExecuteDataset("spApiAIBillingStatus");

                // A missing dataset or one with no tables is treated as a server-side failure
                // (500), not as "no results".
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("executeGetBillingStatus: ExecuteDataset returned NULL or empty");
                    appendError("No response from database.", "", 500);
                    return;
                }

                writeToLog(String.Format("executeGetBillingStatus: ExecuteDataset returned {0} tables", ds.Tables.Count));

                // Check for errors first
                DataTable errorTable = ds.Tables[0];
                // The first table is checked for error rows before any results are read. When
                // errors are reported, the method returns without adding invoice data.
                if (AItableErrorsExist(errorTable))
                {
                    writeToLog("executeGetBillingStatus: Found errors in response");
                    return;
                }

                // Get as DataTable and convert
                DataTable resultsTable = ds.Tables.Count > 1 ? ds.Tables[1] : errorTable;
                // With a single table, that same table serves as the result set. With two or more
                // tables, the second holds the invoices and the first may carry warnings.
                int recordCount = resultsTable?.Rows.Count ?? 0;

                writeToLog(String.Format("executeGetBillingStatus: Found {0} invoices", recordCount));

                // An empty result set is reported as 404 rather than as an empty invoices array.
                if (resultsTable == null || resultsTable.Rows.Count == 0)
                {
                    writeToLog("executeGetBillingStatus: No invoices found, returning NOT_FOUND");
                    appendError("No invoices found matching the provided filters.", "", 404);
                    return;
                }

                data.Add("invoices", getArrayListFromDataTable(resultsTable));

                // Include warnings if available
                if (ds.Tables.Count > 1 && errorTable.Rows.Count > 0)
                {
                    // Warnings are added only when a separate results table exists and the first
                    // table has rows that were not flagged as errors. For example, a first table
                    // with 2 rows and a second with 5 gives "invoices" with 5 entries and
                    // "warnings" with 2.
                    writeToLog(String.Format("executeGetBillingStatus: Adding {0} warnings to response", errorTable.Rows.Count));
                    data.Add("warnings", getArrayListFromDataTable(errorTable));
                }

                writeToLog("executeGetBillingStatus: Method completed successfully");
            }
            catch (Exception e)
            {
                // The exception type, message and stack trace are logged. The message is also
                // echoed to the client with status 500.
                writeToLog("executeGetBillingStatus: Exception caught - " + e.GetType().Name + ": " + e.Message);
                writeToLog("executeGetBillingStatus: StackTrace - " + e.StackTrace);
                appendError("Error retrieving billing status: " + e.Message, "", 500);
            }
        }
    }
}
