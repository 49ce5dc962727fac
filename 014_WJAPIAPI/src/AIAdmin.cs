/*
 * Exposes read-only lookup lists over GET. A request whose action segment is lists is routed to
 * getListData, which turns the caller's list query value into the list name passed to the
 * spInitLoad procedure. The resulting rows are returned under "items" in the shared data response.
 * A missing list name gives 400, an empty result gives 404, and an exception gives 500. Any other
 * action or HTTP verb ends in responseInvalid.
 */
using System;
using System.Data;
using System.Web;

namespace WJAPI.API
{
    /// <summary>
    /// AIAdmin API - Provides read-only administrative data retrieval
    /// </summary>
    public class AIAdmin : APIBase
    {
        public AIAdmin(string path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            writeToLog("AIAdmin.getHandler: Method started, path='" + path + "'");
            string[] parts = path.TrimEnd('/').Split('/');
            // Uses the same routing rule as the other API classes. After trimming a trailing slash
            // and splitting on '/', the fifth element, lower-cased, selects the action.
            string action = parts.Length >= 5 ? parts[4].ToLower() : "";
            writeToLog(String.Format("AIAdmin.getHandler: parts.Length={0}, action='{1}'", parts.Length, action));

            switch (action)
            {
                case "lists":
                    getListData();
                    break;
                default:
                    writeToLog("AIAdmin.getHandler: Unknown action '" + action + "', returning invalid response");
                    responseInvalid();
                    break;
            }
        }

        /// <summary>
        /// GET /AIAdmin/lists?list={listName}
        /// Retrieves lookup/reference data tables.
        /// Maps short API list names to the list name expected by spInitLoad.
        /// </summary>
        private void getListData()
        {
            try
            {
                writeToLog("getListData: Method started");
                writeToLog(String.Format("getListData: Full QueryString = {0}", request.QueryString));

                string listParam = u.OverrideBlank(request.QueryString["list"]);
                writeToLog("getListData: list parameter = '" + listParam + "'");

                // The list name is mandatory. Without it, no database call is made.
                if (listParam.Length == 0)
                {
                    writeToLog("getListData: Missing list parameter, returning BAD_REQUEST");
                    appendError("'list' parameter is required. See documentation for available list types.", "", 400);
                    return;
                }

                // Map short list name to stored procedure
                // Known special cases (no 't' prefix):
                string spList = listParam;
                // These names are passed to spInitLoad as written here, without the 't' prefix
                // that other list names receive.
                string[] specialLists = new string[] {
                    "strings", "preferences", "timePreferences", "listings",
                    "dynamicReports", "ActionLogActions", "ActionLogSection",
                    "POLineType", "ProjectTemplates", "currentUser"
                };

                bool isSpecial = false;
                foreach (string sp in specialLists)
                {
                    // Matching ignores case, and the canonical spelling from the array replaces
                    // the caller's. For example, "STRINGS" becomes "strings".
                    if (listParam.Equals(sp, StringComparison.OrdinalIgnoreCase))
                    {
                        isSpecial = true;
                        spList = sp;
                        break;
                    }
                }

                // If not a special list, add 't' prefix (unless user already included it)
                if (!isSpecial && !listParam.StartsWith("t", StringComparison.OrdinalIgnoreCase))
                {
                    // For example, "Clients" becomes "tClients". Any name already beginning with
                    // 't' or 'T' is passed through unchanged, so both "tClients" and "tasks" are
                    // sent as given.
                    spList = "t" + listParam;
                }

                writeToLog(String.Format("getListData: Resolved SP list name = '{0}', CompanyKey={1}, UserKey={2}", spList, companyKey, userKey));

                d.RemoveParameters();
                d.AddParameter("@List", spList);
                // @CheckTime is always sent as database NULL.
                d.AddParameter("@CheckTime", DBNull.Value);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);

                writeToLog("getListData: Executing spInitLoad");
                DataTable result = d.ExecuteDataTable("spInitLoad");
                int resultCount = result?.Rows.Count ?? 0;
                writeToLog(String.Format("getListData: ExecuteDataTable returned {0} rows", resultCount));

                // An empty or null result is reported as 404 with the name the caller supplied,
                // not the resolved name.
                if (result == null || result.Rows.Count == 0)
                {
                    writeToLog("getListData: No data found for list '" + listParam + "', returning NOT_FOUND");
                    appendError("No data found for list type '" + listParam + "'. Verify the list name is correct.", "", 404);
                    return;
                }

                // The response echoes the list name exactly as the caller typed it, without the
                // resolved prefix or casing.
                data.Add("list", listParam);
                data.Add("items", getArrayListFromDataTable(result));
                writeToLog("getListData: Method completed successfully");
            }
            catch (Exception e)
            {
                // The exception message is returned to the client with status 500 after being
                // logged with its type and stack trace.
                writeToLog("getListData: Exception caught - " + e.GetType().Name + ": " + e.Message);
                writeToLog("getListData: StackTrace - " + e.StackTrace);
                appendError("Unknown error: " + e.Message, "", 500);
            }
        }

        /// <summary>
        /// Only GET is supported. POST, PUT and DELETE all return the invalid-request response.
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
    }
}
