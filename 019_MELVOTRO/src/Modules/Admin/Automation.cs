/*
 * Serves remote requests that list, load, save and delete a company's automation rules, and that
 * search for the entities a rule can target. Each public method first calls initRequest and
 * returns the prepared response if that fails. It then runs stored procedures through the
 * inherited helper d, clearing d's parameters before every call because the same helper carries
 * parameters from one call to the next. Results go into the inherited data table and are sent back
 * with setResponse. Before touching a supplied rule key, getData, updateRule and deleteData check
 * it with isCompanyRule and answer with access denied when the key is not in the company's list.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.CommonFunctions;
using CommonFunctions = GALTEVIO.Framework.CommonFunctions;

namespace MELVOTRO.Modules.Admin
{
    public class Automation : GALTEVIO.Framework.RemoteObjectHandler
    {
        // constructor
        public Automation()
        {
        }

        // ============================== ACCESIBLE METHODS ==============================

        // loads list of automation rules
        public ASObject loadRules(ASObject request)
        {
            // When initRequest fails, response already holds the result to send back, so nothing
            // below runs.
            if (!initRequest(request, true, false)) return response;

            // *************************************************
            // RETRIEVE REQUIRED PARAMETERS HANDLE SECURITY HERE
            // *************************************************
            if (!loaded("loaded")) packageSetup(data, "", "adminsetup_automation", "", "adminRuleList", "");

            // Clears parameters left over from any earlier call on d, so only the company and user
            // keys reach the procedure.
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            // The rule list is returned under the name "table", which is the same list
            // isCompanyRule searches.
            addTable(d.ExecuteDataTable("sptAutoRuleGetList"), "table");

            return setResponse();
        }

        // load data tables and associated data for main page
        public ASObject getData(ASObject request)
        {
            // set the request object then return if there are any errors from Access Security
            if (!initRequest(request, true, false)) return response;

            // *************************************************
            // RETRIEVE REQUIRED PARAMETERS HANDLE SECURITY HERE
            // *************************************************
            if (!loaded("loaded"))
            {
                packageSetup(data, "", "adminsetup_automation", "", "", "");
            }

            // load standard Lookup tables
            RemoteObjectRequest list = new RemoteObjectRequest(companyKey, userKey);
            // The list names are passed as one pipe-separated string, and loadStandardLists
            // returns their tables inside its "data" object.
            list.clearParams();
            list.addParam("lists", "tProjectStatus|tProjectBillingStatus|tProjectType|tTeam|tOffice");
            ListManager fmListMgr = new ListManager();
            ASObject listResults = fmListMgr.loadStandardLists(list);
            // This inner object is stored as data["lists"], and the spec field sets, timeline
            // segments and project custom fields below are added to it, so they all reach the
            // client under "lists".
            ASObject dataObj = (ASObject)((Hashtable)listResults)["data"];
            ((Hashtable)data)["lists"] = dataObj;
            
            d.RemoveParameters();
            d.AddParameter("@OwnerEntityKey", companyKey);
            // Asks for the company's active field sets tied to "Spec" and stores them as SpecDef.
            d.AddParameter("@AssociatedEntity", "Spec");
            d.AddParameter("@Active", 1);
            ((Hashtable)dataObj).Add("SpecDef", d.ExecuteDataTable("spCF_tFieldSetGetList"));

            list = new RemoteObjectRequest(companyKey, userKey);
            list.clearParams();
            list.addParam("companyKey", companyKey);
            CommonFunctions.Lookup lookupMgr = new CommonFunctions.Lookup();
            // Only the "table" entry of the timeline lookup's data is kept, under the name
            // tTimelineSegment.
            listResults = lookupMgr.timelineSegment(list);
            ASObject segmentObj = (ASObject)((Hashtable)listResults)["data"];
            ((Hashtable)dataObj).Add("tTimelineSegment", ((Hashtable)segmentObj)["table"]);


            CFManager CFMgr = new CFManager();
            // Finds the company's "Project" field set key, then loads its custom fields as
            // ProjectCF.
            long fskey = CFMgr.getFieldSetKey("Project", companyKey, 0);
            ((Hashtable)dataObj).Add("ProjectCF", CFMgr.loadCF(fskey, 0, false, (int)userKey, ""));
            
            // A missing or blank ruleKey becomes 0, so only the lookup lists are returned, which
            // is the case for a new rule.
            if (u.OverrideBlank(((Hashtable)parms)["ruleKey"], 0, "") > 0)
            {
                // The ownership check runs before any rule data is read, so a key from another
                // company returns access denied with no rule content.
                if (!isCompanyRule(u.OverrideBlank(((Hashtable)parms)["ruleKey"], 0, ""))) return setResponseAccessDenied();
                // Also drops the parameters isCompanyRule left on d.
                d.RemoveParameters();
                d.AddParameter("@RuleKey", ((Hashtable)parms)["ruleKey"]);
                DataSet ds = d.ExecuteDataset("sptAutoRuleGet");
                if (ds.Tables.Count > 0)
                {
                    // The rule row, its targets and its actions come from the first three tables
                    // of one result set, and they are filled only when the first table has a row.
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        ((Hashtable)data)["rule"] = getASObjectFromDataRow(ds.Tables[0].Rows[0]);
                        ((Hashtable)data)["targets"] = ds.Tables[1];
                        ((Hashtable)data)["actions"] = ds.Tables[2];
                    }
                }
            }
            

            return setResponse();
        }


        // inserts or updates a rule
        public ASObject updateRule(ASObject request)
        {
            // set the request object then return if there are any errors from Access Security
            if (!initRequest(request, true, false)) return response;

            ASObject rule = (ASObject)((Hashtable)parms)["rule"];

            // A rule other than 0 must be the company's.
            long existingRuleKey = u.OverrideBlank(((Hashtable)rule)["RuleKey"], 0, "");
            // Key 0 means a new rule, so there is nothing to check and the procedure inserts it.
            if (existingRuleKey != 0 && !isCompanyRule(existingRuleKey)) return setResponseAccessDenied();

            // Discards the parameters from the ownership check before the save parameters are
            // built.
            d.RemoveParameters();
            d.AddParameter("@RuleKey", u.OverrideBlank(((Hashtable)rule)["RuleKey"], 0, ""));
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Name", u.OverrideBlank(((Hashtable)rule)["Name"]));
            d.AddParameter("@Description", u.OverrideBlank(((Hashtable)rule)["Description"]));
            d.AddParameter("@Scope", u.OverrideBlank(((Hashtable)rule)["Scope"]));
            d.AddParameter("@Active", u.OverrideBlank(((Hashtable)rule)["Active"], 0, ""));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@Private", u.OverrideBlank(((Hashtable)rule)["Private"], 0, ""));
            d.AddParameter("@Event", u.OverrideBlank(((Hashtable)rule)["Event"]));
            d.AddParameter("@Options", u.DBValue(u.OverrideBlank(((Hashtable)rule)["Options"])));
            d.AddParameter("@Conditions", u.DBValue(u.OverrideBlank(((Hashtable)rule)["Conditions"])));
            d.ExecNonQuery("sptAutoRuleUpdate");

            // The procedure's return value is taken as the saved rule's key.
            long ruleKey = d.ReturnValue;

            // When the key is not positive, no targets or actions are written and no ruleKey is
            // returned to the client.
            if (ruleKey > 0)
            {
                // Each target is inserted under the returned key, so a new rule's targets attach
                // to the key the database just assigned.
                foreach (ASObject obj in (Array)((Hashtable)parms)["targets"])
                {
                    d.RemoveParameters();
                    d.AddParameter("@RuleKey", ruleKey);
                    d.AddParameter("@Entity", u.OverrideBlank(((Hashtable)obj)["Entity"]));
                    d.AddParameter("@EntityKey", u.OverrideBlank(((Hashtable)obj)["EntityKey"], 0, ""));
                    d.ExecNonQuery("sptAutoRuleTargetInsert");
                }

                foreach(ASObject obj in (Array)((Hashtable)parms)["actions"])
                {
                    // Actions whose ActionType is blank are skipped rather than stored.
                    if(u.OverrideBlank(((Hashtable)obj)["ActionType"]).Length > 0)
                    {
                        d.RemoveParameters();
                        d.AddParameter("@RuleKey", ruleKey);
                        d.AddParameter("@ActionType", ((Hashtable)obj)["ActionType"]);
                        d.AddParameter("@DisplayOrder", u.OverrideBlank(((Hashtable)obj)["DisplayOrder"], 0, ""));
                        d.AddParameter("@Options", u.OverrideBlank(((Hashtable)obj)["Options"]));
                        d.ExecNonQuery("sptAutoActionInsert");
                    }
                }

                ((Hashtable)data)["ruleKey"] = ruleKey;
            }

            return setResponse();
        }


        // delete an automation rule
        public ASObject deleteData(ASObject request)
        {
            // set the request object then return if there are any errors from Access Security
            if (!initRequest(request, true, false)) return response;
            
            // A rule other than 0 must be the company's.
            long ruleKey = u.OverrideBlank(((Hashtable)parms)["ruleKey"], 0, "");
            // A zero key skips the check and goes straight to sptAutoRuleDelete.
            if (ruleKey != 0 && !isCompanyRule(ruleKey)) return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@RuleKey", ruleKey);
            d.ExecNonQuery("sptAutoRuleDelete");

            return setResponse();
        }

        public ASObject getTargetList(ASObject request)
        {
            if(!initRequest(request, true, false)) return response;

            string entity = u.OverrideBlank(((Hashtable)parms)["entity"]);
            string searchText = u.OverrideBlank(((Hashtable)parms)["searchText"]);

            CommonFunctions.Lookup lookupMgr = new CommonFunctions.Lookup();
            RemoteObjectRequest robj = new RemoteObjectRequest(companyKey, userKey);

            // Any entity other than client, campaign or project adds no table, and the response is
            // still sent as a success.
            switch(entity)
            {
                case "client":
                    robj.clearParams();
                    // The search text is passed to the lookup as its "value" parameter.
                    robj.addParam("value", searchText);
                    addTable(u.getDataTable(lookupMgr.client(robj), "table"), "table");
                    break;
                case "campaign":
                    robj.clearParams();
                    robj.addParam("value", searchText);
                    addTable(u.getDataTable(lookupMgr.campaign(robj), "table"), "table");
                    break;
                case "project":
                    robj.clearParams();
                    robj.addParam("value", searchText);
                    addTable(u.getDataTable(lookupMgr.project(robj), "table"), "table");
                    break;
            }

            return setResponse();            
        }

        // True when the rule is in the company's list, as loadRules reads it.
        private bool isCompanyRule(long ruleKey)
        {
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            // Rereads the full list that loadRules returns and filters it in memory: for key 42
            // the filter is "RuleKey = 42", and any matching row counts as owned. Because this
            // uses d, its parameters stay on d until the caller clears them.
            return d.ExecuteDataTable("sptAutoRuleGetList").Select("RuleKey = " + ruleKey).Length > 0;
        }
    }
}
