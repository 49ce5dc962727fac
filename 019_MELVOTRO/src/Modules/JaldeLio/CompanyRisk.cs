/*
 * Serves the company risk screens: risk notifications, their acknowledgement, the rules behind
 * them, and per-company history. Each handler initialises the request, clears the shared parameter
 * list on d, runs a stored procedure and returns the collected data via setResponse. The two
 * acknowledgement handlers call the same procedure with a different ownership flag, and only the
 * manager form requires the metrics right. Saving rules accepts either the metrics right or an
 * admin flag read from sptUserGetAdmin.
 */
using System.Collections.Generic;
using System.Collections;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Web;
using System.Web.SessionState;

/*
 * Supported Actions
 *
 * companyRisk.notifications.load
 *      - Loads all risk notifications
 *
 * companyRisk.notifications.acknowledge
 *      - Fields:
 *          companyRiskNotificationKey
 *
 * companyRisk.notifications.acknowledgeAsManager
 *      - Acknowledges a notification without ownership checks (requires metrics right)
 *      - Fields:
 *          companyRiskNotificationKey
 *
 * companyRisk.notifications.count
 *      - Returns the count of unacknowledged notifications
 *
 * companyRisk.rules.load
 *      - Returns all risk rules
 *
 * companyRisk.rules.save
 *      - Fields:
 *          rules - array of {RuleCode, Enabled, ReasonTemplate, ThresholdDays, ThresholdMonths, Severity}
 *
 * companyRisk.clients.load
 *      - Returns all clients with current risk flags
 *
 * companyRisk.history.get
 *      - Fields:
 *          companyKey
 */

namespace MELVOTRO.Modules.JaldeLio
{
    public class CompanyRisk : RemoteObjectHandler
    {
        /// <summary>
        /// The list procedure receives no parameters, so this call applies no per-user filter; the
        /// admin lookup is a separate second call.
        /// </summary>
        public ASObject loadCompanyRiskNotifications(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            packageSetup(data, "", "", "", "companyRiskNotifications");

            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptCompanyRiskNotificationGetList"), "notifications");

            // Include admin flag for this user
            d.RemoveParameters();
            d.AddParameter("@UserKey", userKey);
            DataRow adminRow = d.ExecuteDataRow("sptUserGetAdmin");
            // When sptUserGetAdmin returns no row, Populated is false and isAdmin defaults to 0
            // instead of reading from the missing row.
            data["isAdmin"] = d.Populated ? adminRow["IsAdmin"] : (object)0;

            return setResponse();
        }

        /// <summary>
        /// Regular acknowledgement: the procedure is told to enforce ownership, and no right is
        /// checked beyond initRequest.
        /// </summary>
        public ASObject acknowledgeCompanyRiskNotification(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            d.RemoveParameters();
            d.AddParameter("@CompanyRiskNotificationKey", parms["companyRiskNotificationKey"]);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@EnforceOwnership", 1L); // Always enforce ownership

            d.ExecNonQuery("sptCompanyRiskNotificationAcknowledge");

            return setResponse();
        }

        /// <summary>
        /// Same procedure as acknowledgeCompanyRiskNotification with ownership turned off, so a
        /// metrics holder can dismiss any notification.
        /// </summary>
        public ASObject acknowledgeCompanyRiskNotificationAsManager(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("metrics")) { return setResponseAccessDenied(); }

            d.RemoveParameters();
            d.AddParameter("@CompanyRiskNotificationKey", parms["companyRiskNotificationKey"]);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@EnforceOwnership", 0L); // Manager dismiss — no ownership check

            d.ExecNonQuery("sptCompanyRiskNotificationAcknowledge");

            return setResponse();
        }

        public ASObject getCompanyRiskNotificationCount(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            d.RemoveParameters();
            d.AddParameter("@UserKey", userKey);
            DataRow countRow = d.ExecuteDataRow("sptCompanyRiskNotificationGetCount");
            // If no row comes back, the count is reported as 0 instead of indexing an empty
            // result.
            data["count"] = d.Populated ? countRow["Count"] : (object)0;

            return setResponse();
        }

        public ASObject loadCompanyRiskRules(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptCompanyRiskRuleGetList"), "rules");

            return setResponse();
        }

        public ASObject saveCompanyRiskRules(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            // Without the metrics right the user must be flagged admin; the tests run left to
            // right, so a missing row or a null IsAdmin is rejected before Convert.ToBoolean.
            // Example: no metrics right and IsAdmin 1 passes, while IsAdmin 0 or null is denied.
            if (!hasRight("metrics"))
            {
                d.RemoveParameters();
                d.AddParameter("@UserKey", userKey);
                DataRow adminRow = d.ExecuteDataRow("sptUserGetAdmin");
                if (!d.Populated || adminRow["IsAdmin"] == System.DBNull.Value || !System.Convert.ToBoolean(adminRow["IsAdmin"]))
                {
                    return setResponseAccessDenied();
                }
            }

            // A missing rules field saves nothing but still returns a normal response.
            if (parms["rules"] != null)
            {
                // Each rule is written by its own procedure call keyed by RuleCode, so an array of
                // three rules makes three updates.
                foreach (ASObject rule in (IEnumerable)parms["rules"])
                {
                    d.RemoveParameters();
                    d.AddParameter("@RuleCode", rule["RuleCode"]);
                    // A blank Enabled value is stored as 0.
                    d.AddParameter("@Enabled", u.OverrideBlank(rule["Enabled"], 0L));
                    d.AddParameter("@ReasonTemplate", u.DBValue(rule["ReasonTemplate"]));
                    d.AddParameter("@ThresholdDays", u.DBValue(rule["ThresholdDays"]));
                    d.AddParameter("@ThresholdMonths", u.DBValue(rule["ThresholdMonths"]));
                    d.AddParameter("@Severity", u.DBValue(rule["Severity"]));

                    d.ExecNonQuery("sptCompanyRiskRuleUpdate");
                }
            }

            return setResponse();
        }

        public ASObject loadCompanyRiskClients(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            packageSetup(data, "", "", "", "companyRiskClients");

            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptCompanyRiskNotificationGetClientList"), "clients");

            return setResponse();
        }

        public ASObject getCompanyRiskClientHistory(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            d.RemoveParameters();
            // The company key goes to the procedure as received, with no blank default applied.
            d.AddParameter("@CompanyKey", parms["companyKey"]);
            addTable(d.ExecuteDataTable("sptCompanyRiskNotificationGetHistory"), "history");

            return setResponse();
        }
    }
}
