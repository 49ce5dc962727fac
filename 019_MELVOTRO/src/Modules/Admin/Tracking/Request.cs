/*
 * Maintains project request definitions (tRequestDef rows) and the records attached to them:
 * security access entries, spec sheets, selectable spec and deliverable-type lists, approval steps
 * and custom field sets. Every public method follows the same path: initRequest on the incoming
 * ASObject, then checkAccess for "adminsetup_projrequest", then one or more named procedure calls
 * or inline SQL statements, with results placed in data or response and returned through
 * setResponse. Negative return values from the calls are mapped to appendError or u.ErrorAdd
 * entries rather than thrown, so callers must inspect the response for errors. copyProjectRequest
 * is the one multi-step workflow: it inserts the new definition first and then uses the new key to
 * recreate each dependent row set.
 */
using System;
using System.Data;
using System.Collections;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Tracking
{
    /// <summary>
    /// Each public method takes the client's ASObject and returns one of three things: response
    /// unchanged when initRequest fails, the result of setResponseAccessDenied when checkAccess
    /// fails, or otherwise the result of setResponse. Shared state such as parms, data, response,
    /// companyKey and userKey is not declared here and is read only after initRequest has run.
    /// </summary>
    public class Request : GALTEVIO.Framework.RemoteObjectHandler
    {
        /// <summary>
        /// Get the list of project request definitions
        /// <param name="request">[parms][sessionKey]</param>
        /// <returns>[response][list][...]</returns>
        /// </summary>
        public ASObject loadProjectRequests(ASObject request)
        {
            // The two guards run in this order in every method of the class. A false from
            // initRequest returns response as it stands, and checkAccess for
            // "adminsetup_projrequest" is only reached after that succeeds. A false from
            // checkAccess returns before any database call is made.
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();
            // packageSetup runs only when loaded("loaded") is false. It receives data, the right
            // names "adminsetup_billing,cm_editcontacts" and the setting name
            // UseTypeOnDeliverables; getRequestByKey makes the same call with Customizations
            // added.
            if (!loaded("loaded"))
                packageSetup(data, "", "adminsetup_billing,cm_editcontacts", "UseTypeOnDeliverables");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // @Active and @UserKey are sent as DBNull.Value, so sptRequestDefGetList receives SQL
            // NULL for both instead of a filter value.
            d.AddParameter("@Active", DBNull.Value);
            d.AddParameter("@UserKey", DBNull.Value);
            // The returned DataTable is handed to addTable under the name "list".
            addTable(d.ExecuteDataTable("sptRequestDefGetList"), "list");
            return setResponse();
        }

        /// <summary>
        /// Add security access entries to tSecurityAccess
        /// <param name="request">[parms][requestDefKey][companyKey][securityGroupKeys][userKeys]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject addSecurityAccess(ASObject request)
        {

            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // Both key lists arrive as pipe-delimited strings. securityGroupKeys takes precedence
            // whenever it is non-empty, so a request carrying both lists writes only group entries
            // and ignores userKeys.
            string securityGroupKeys = u.OverrideBlank(parms["securityGroupKeys"]);
            string userKeys = u.OverrideBlank(parms["userKeys"]);

            string[] userOrGroupKeys;
            bool isSecurityGroup = false;
            if (securityGroupKeys.Length > 0)
            {
                isSecurityGroup = true;
                // Example: "4|9|12" splits into three keys, which gives three
                // sptSecurityAccessInsert calls.
                userOrGroupKeys = securityGroupKeys.Split('|');
            }
            else
            {
                // This branch runs whenever securityGroupKeys is empty, even if userKeys is empty
                // too. "".Split('|') returns one empty string, so in that case the loop body still
                // executes once, with an empty key.
                userOrGroupKeys = userKeys.Split('|');
            }


            // Each key gets its own insert, always with Entity "tRequestDef" and the EntityKey
            // taken from parms["requestDefKey"].
            foreach (string key in userOrGroupKeys)
            {
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@Entity", "tRequestDef");
                d.AddParameter("@EntityKey", parms["requestDefKey"]);
                // Exactly one of the two identity parameters carries the key. The key is passed as
                // the string produced by Split, while the unused slot is sent as a long zero.
                if (isSecurityGroup)
                {
                    d.AddParameter("@SecurityGroupKey", key);
                    d.AddParameter("@UserKey", (long)0);
                }
                else
                {
                    d.AddParameter("@SecurityGroupKey", (long)0);
                    d.AddParameter("@UserKey", key);
                }

                d.ExecNonQuery("sptSecurityAccessInsert");
            }

            return setResponse();
        }

        /// <summary>
        /// Delete tRequestDef and all specialized children
        /// <param name="request">[parms][sessionKey][requestDefKey]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject deleteProjectRequest(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // The key is bound as SqlDbType.Int with a size argument of 16. The child deletes
            // further down pass parms["requestDefKey"] without an explicit type.
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, parms["requestDefKey"]);

            // The parent definition is deleted first. The field set and the list rows are removed
            // only when this call ends with no errors and a non-negative return value.
            d.ExecNonQuery("sptRequestDefDelete");
            // ErrorCount is converted to double and compared with zero. Any nonzero count skips
            // both the return-value handling and the child deletes.
            if (Convert.ToDouble(d.ErrorCount) == 0)
            {
                // A negative return value stops the cleanup. Only -1 becomes an error entry (code
                // "-1" under "requestDefDelete"); any other negative value produces a response
                // with no added error.
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-1", "requestDefDelete");
                    }
                }
                else
                {
                    // Cleanup order: first the custom field set named by parms["fieldSetKey"],
                    // read through u.OverrideBlank with 0L, then every tRequestDefListSpec row,
                    // then every tRequestDefListType row of the definition. The field set key
                    // comes from the client, not from the deleted row.
                    d.RemoveParameters();
                    d.AddParameter("@FieldSetKey", u.OverrideBlank(parms["fieldSetKey"], 0L, ""));
                    d.ExecNonQuery("spCF_tFieldSetDelete");

                    d.RemoveParameters();
                    d.AddParameter("@RequestDefKey", parms["requestDefKey"]);
                    d.ExecNonQuery("sptRequestDefListSpecDeleteAll");

                    d.RemoveParameters();
                    d.AddParameter("@RequestDefKey", parms["requestDefKey"]);
                    d.ExecNonQuery("sptRequestDefListTypeDeleteAll");
                }
            }
            return setResponse();
        }

        /// <summary>
        /// Remove security access entries to tSecurityAccess
        /// <param name="request">[parms][requestDefKey][securityGroupKey][userKey]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject deleteSecurityAccess(ASObject request)
        {

            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Entity", "tRequestDef");
            d.AddParameter("@EntityKey", parms["requestDefKey"]);
            // The entry is identified by the same CompanyKey, Entity and EntityKey triple that
            // addSecurityAccess writes, plus either a group key or a user key. Both keys are read
            // through u.OverrideBlank with 0L.
            d.AddParameter("@SecurityGroupKey", u.OverrideBlank(parms["securityGroupKey"], 0L, ""));
            d.AddParameter("@UserKey", u.OverrideBlank(parms["userKey"], 0L, ""));

            d.ExecNonQuery("sptSecurityAccessDelete");

            return setResponse();
        }

        /// <summary>
        /// Delete tRequestDefSpec and its children
        /// <param name="request">[parms][sessionKey][requestDefSpecKey]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject deleteSpecSheet(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // The spec row key is bound as SqlDbType.Int with size 16, taken directly from parms.
            d.AddParameter("@RequestDefSpecKey", SqlDbType.Int, 16, parms["requestDefSpecKey"]);

            d.ExecNonQuery("sptRequestDefSpecDelete");
            // ReturnValue is examined only when d.ErrorCount converts to zero. A -1 adds the fixed
            // "could not be deleted" message; other negative values add nothing.
            if (Convert.ToDouble(d.ErrorCount) == 0)
            {
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        u.ErrorAdd("This value could not be deleted");
                    }
                }
            }
            return setResponse();
        }

        /// <summary>
        /// Delete tRequestDefListSpec
        /// <param name="request">[parms][sessionKey][requestDefSpecListKey]</param>
        /// <returns>[response][requestDefSpecListKey]</returns>
        /// </summary>
        public ASObject deleteRequestDefListSpec(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // The parsed key is kept in a local variable, so the value sent to
            // sptRequestDefListSpecDelete is the same value echoed back.
            long requestDefSpecListKey = u.OverrideBlank(parms["requestDefSpecListKey"], (long)0, "");

            d.RemoveParameters();
            d.AddParameter("@RequestDefSpecListKey", requestDefSpecListKey);

            d.ExecNonQuery("sptRequestDefListSpecDelete");

            // The key is written under data["requestDefSpecListKey"] unconditionally, whatever the
            // delete did, so the caller can tell which row the response refers to.
            data["requestDefSpecListKey"] = requestDefSpecListKey;

            return setResponse();
        }

        /// <summary>
        /// Get the list of available spec sheets to add to the project request definition
        /// <param name="request">[parms][sessionKey]</param>
        /// <returns>[response][list][...]</returns>
        /// </summary>
        public ASObject getAvailableSpecSheets(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            //get list of all specs
            d.RemoveParameters();
            // The candidates are the company's field sets with AssociatedEntity "Spec" and @Active
            // 1. Each row is later expanded with its custom field definition.
            d.AddParameter("@OwnerEntityKey", companyKey);
            d.AddParameter("@AssociatedEntity", "Spec");
            d.AddParameter("@Active", 1);
            DataTable fields = d.ExecuteDataTable("spCF_tFieldSetGetList");

            // A single CFManager instance serves every row of the loop.
            CFManager cfm = new CFManager();

            ArrayList specSheetsAL = new ArrayList();

            foreach (DataRow dr in fields.Rows)
            {
                ASObject specSheetObj = new ASObject();
                // The row's columns become the base object, and the ASObject created on the line
                // above is replaced by this result.
                specSheetObj = u.getASObjectFromDataRow(dr);
                //get the cf for this field set
                specSheetObj["CF"] = cfm.loadCF(Convert.ToInt64(dr["FieldSetKey"]), 0L, false, (int)userKey, "", false, 0L);

                specSheetsAL.Add(specSheetObj);
            }

            // The ArrayList is turned into an object[] under data["specSheets"]. When no spec
            // field sets exist, this is an empty array.
            data["specSheets"] = specSheetsAL.ToArray();

            return setResponse();
        }

        /// <summary>
        /// Get the request definition by key
        /// <param name="request">[parms][sessionKey][requestKey]</param>
        /// <returns>[response][requestDef]</returns>
        /// </summary>
        public ASObject getRequestByKey(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();
            // This is the same packageSetup call as in loadProjectRequests plus the Customizations
            // setting, again made only when loaded("loaded") is false.
            if (!loaded("loaded"))
                packageSetup(data, "", "adminsetup_billing,cm_editcontacts", "UseTypeOnDeliverables,Customizations");

            // Convert.ToInt32 accepts a numeric or string requestKey. A null value becomes 0, and
            // a non-numeric string throws FormatException before any of the reads below.
            int requestDefKey = Convert.ToInt32(parms["requestKey"]);

            // Four reads fill data, all keyed by the same requestDefKey: the definition row as an
            // ASObject under "requestDef", its security assignments, its selectable spec list and
            // its selectable deliverable-type list.
            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
            data.Add("requestDef", getASObjectFromDataRow(d.ExecuteDataRow("sptRequestDefGet")));

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Entity", "tRequestDef");
            d.AddParameter("@EntityKey", requestDefKey);
            // This is called with the same CompanyKey, Entity "tRequestDef" and EntityKey triple
            // that addSecurityAccess and deleteSecurityAccess use.
            data.Add("security", d.ExecuteDataTable("sptSecurityAccessGetAssigned"));

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", requestDefKey);
            data.Add("addSheets", d.ExecuteDataTable("sptRequestDefListSpecGet"));

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", requestDefKey);
            data.Add("addTypes", d.ExecuteDataTable("sptRequestDefListTypeGet"));

            return setResponse();
        }

        /// <summary>
        /// Get the approval steps for a given tRequestDef
        /// <param name="request">[parms][sessionKey][requestKey]</param>
        /// <returns>[response][requestDef]</returns>
        /// </summary>
        public ASObject getApprovalSteps(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // requestKey is read through u.OverrideBlank with -1L and cast to int. It reaches the
            // SQL only as the @requestKey parameter and is never concatenated into the text.
            int requestDefKey = (int)u.OverrideBlank(parms["requestKey"], -1L, "");
            d.RemoveParameters();
            d.AddParameter("@requestKey", requestDefKey);
            string sql = " SELECT * ";
            // ActionText maps the numeric Action column: 1 gives 'Edit', 2 gives 'Approve' and 3
            // gives 'Notify'. Any other value yields NULL because the CASE has no ELSE.
            sql += " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText ";
            // The correlated subquery uses FOR XML PATH('') to join ', First Last' for each
            // assigned user in DisplayOrder, and SUBSTRING from position 3 drops the leading comma
            // and space. Example: users "A B" and "C D" give ", A B, C D", which is returned as "A
            // B, C D". A step with no users gets NULL.
            sql += " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey ";
            sql += " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users ";
            // Only steps whose Entity is 'ProjectRequest' and whose EntityKey matches are
            // returned, ordered by the step's DisplayOrder. The (nolock) hints read without
            // waiting on locks.
            sql += " from tApprovalStepDef asd (nolock) WHERE Entity = 'ProjectRequest' and EntityKey = @requestKey";
            sql += " Order By asd.DisplayOrder";
            // The query runs as CommandType.Text. copyProjectRequest builds identical text to read
            // the steps it copies.
            DataTable approvalSteps = d.ExecuteDataTable(CommandType.Text, sql);

            data.Add("approvalSteps", approvalSteps);

            return setResponse();
        }

        /// <summary>
        /// Get the list of available Security Groups for a tRequestDef
        /// <param name="request">[parms][sessionKey][existingSecurityGroups]</param>
        /// <returns>[response][SecurityGroups]</returns>
        /// </summary>
        public ASObject getAvailableSecurityList(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();
            // existingSecurityGroups must be an array of ASObjects that carry a SecurityGroupKey.
            // Any other type makes the cast throw InvalidCastException, and a null value fails at
            // the foreach.
            Array existingSecurityGroups = (Array)parms["existingSecurityGroups"];
            Hashtable sgHashtable = new Hashtable();
            foreach (ASObject sgHashtableItem in existingSecurityGroups)
            {
                // Keys are stored as strings prefixed with "sg"; for example, group key 12 becomes
                // "sg12". The lookup below builds the same form, so the two prefixes must stay
                // identical.
                string prefix = "sg";
                string keyValue = prefix + u.OverrideBlank(sgHashtableItem["SecurityGroupKey"], 0L, "").ToString();
                // The Contains check prevents Hashtable.Add from throwing ArgumentException when
                // the client sends the same group twice.
                if (!sgHashtable.Contains(keyValue))
                {
                    sgHashtable.Add(keyValue, true);
                }
            }

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Active", 1);
            // Every active group of the company is listed. Groups whose "sg"-prefixed key is in
            // the set are skipped, which leaves only groups not yet assigned.
            Array securityGroups = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"));
            ArrayList returnSecurityGroupsAL = new ArrayList();

            foreach (ASObject securityGroupItem in securityGroups)
            {
                if (!sgHashtable.Contains("sg" + u.OverrideBlank(securityGroupItem["SecurityGroupKey"], 0L, "").ToString()))
                {
                    // Each remaining group is returned as a new object holding only its key and
                    // name plus fixed defaults: CanView 1, CanEdit 0 and EditLabel "view only".
                    ASObject availablesecurityGroup = new ASObject();
                    availablesecurityGroup["SecurityGroupKey"] = u.OverrideBlank(securityGroupItem["SecurityGroupKey"], 0L, "");
                    availablesecurityGroup["GroupName"] = u.OverrideBlank(securityGroupItem["GroupName"]);
                    availablesecurityGroup["CanView"] = 1;
                    availablesecurityGroup["CanEdit"] = 0;
                    availablesecurityGroup["EditLabel"] = "view only";
                    returnSecurityGroupsAL.Add(availablesecurityGroup);
                }
            }
            // The result goes directly into response["SecurityGroups"]; the other methods of the
            // class write their results to data or through addTable.
            response["SecurityGroups"] = returnSecurityGroupsAL.ToArray();
            return setResponse();
        }

        /// <summary>
        /// Get the list of users for the tApprovalStepDef
        /// <param name="request">[parms][sessionKey][approvalStepDefKey]</param>
        /// <returns>[response][users]</returns>
        /// </summary>
        public ASObject getUsersForApprovalStep(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();
            // The key is passed on as received, without conversion, and the list comes back under
            // data["users"].
            object approvalStepDefKey = parms["approvalStepDefKey"];

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@ApprovalStepDefKey", approvalStepDefKey);
            data.Add("users", d.ExecuteDataTable("sptApprovalStepUserDefGetList"));
            return setResponse();
        }

        /// <summary>
        /// Get the list of spec sheets for the tRequestDef
        /// <param name="request">[parms][sessionKey][requestKey]</param>
        /// <returns>[response][specSheets]</returns>
        /// </summary>
        public ASObject getSpecSheets(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // Convert.ToInt32 turns a null requestKey into 0 and throws FormatException on a
            // non-numeric string, before the list is read.
            int requestDefKey = Convert.ToInt32(parms["requestKey"]);

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", requestDefKey);
            data.Add("specSheets", d.ExecuteDataTable("sptRequestDefSpecGetList"));

            return setResponse();
        }

        /// <summary>
        /// Insert tRequestDef
        /// <param name="request">[parms][sessionKey][requestDef]</param>
        /// <returns>[response][RequestKey]</returns>
        /// </summary>
        public ASObject insertProjectRequest(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            ASObject requestDef = (ASObject)parms["requestDef"];
            //get new field set key
            CFManager cf = new CFManager();
            int returnKey;

            //generate new tRequestDef cf set
            long newFieldSetKey = cf.GetNewFieldSetKey("RequestDef", companyKey, "RequestDef", userKey);

            // Building the parameters and running the insert share one try block. An exception is
            // recorded through appendError with its message under "row", and execution then
            // continues into the ReturnValue checks below instead of returning.
            try
            {
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(userKey));
                d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(requestDef["RequestName"]));
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newFieldSetKey);
                d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(requestDef["RequestPrefix"]));
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(requestDef["Description"]));
                // ProjectDescription is bound as SqlDbType.Text with size int.MaxValue. The
                // VarChar fields get explicit sizes, such as 20 for RequestPrefix and 200 for
                // RequestName.
                d.AddParameter("@ProjectDescription", SqlDbType.Text, int.MaxValue, u.DBValue(requestDef["ProjectDescription"]));
                d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(requestDef["NextRequestNum"]));
                d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayProjectFields"]));
                d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayClientProjNbr"]));
                d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectName"]));
                d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectDescription"]));
                d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequesterToProjectTeam"]));
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(requestDef["SendConfirmation"]));
                d.AddParameter("@ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(requestDef["ConfirmationMessage"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(requestDef["Active"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(requestDef["UseDefaultNameAndEmail"]));
                d.AddParameter("@MinDays", u.DBValue(requestDef["MinDays"]));
                d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayCampaign"]));
                // The parameter is named @PrintSpecOnSepPages, but its value is read from the
                // PrintSpecOnSeparatePages field of requestDef.
                d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(requestDef["PrintSpecOnSeparatePages"]));
                d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(requestDef["TemplateProjectNumber"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["SendForApprovalEmailSubject"]));
                // From this line on, the flag fields go through u.OverrideBlank with a numeric
                // fallback instead of u.DBValue. NotifyUsersWhenSentForReview and
                // SendIndividualApprovedEmails use 1L; the others use 0L.
                d.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DisplayDivisionProduct"], 0L, ""));
                d.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["RequireAttachments"], 0L, ""));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ClientEmailSubject"]));
                d.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["SelectSpecAddList"], 0L, ""));
                d.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["IncludesDeliverables"], 0L, ""));
                d.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DeliverableTypeList"], 0L, ""));
                d.AddParameter("@NotifyUsersWhenSentForReview", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["NotifyUsersWhenSentForReview"], 1L, ""));
                d.AddParameter("@EmailOnProjectCreate", u.OverrideBlank(requestDef["EmailOnProjectCreate"], 0L, ""));
                d.AddParameter("@CancelEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["CancelEmailSubject"]));
                d.AddParameter("@SendIndividualApprovedEmails", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["SendIndividualApprovedEmails"], 1L, ""));
                // @oIdentity is an output parameter. After a non-negative return, its value is
                // read back as the new definition's key.
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);

                d.ExecNonQuery("sptRequestDefInsert");
            }
            catch (Exception ex)
            {
                appendError(ex.Message, "row");
            }

            // ReturnValue is checked even when the insert threw. A -1 adds the "could not be
            // updated" message, a -2 adds code "-2" under "requestDef", and any other negative
            // value adds nothing.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    u.ErrorAdd("This value could not be updated");
                }
                if (d.ReturnValue == -2)
                {
                    appendError("-2", "requestDef");
                }
            }
            else
            {
                // The new key is cast to int and returned under data["RequestKey"].
                returnKey = (int)u.OverrideBlank(d.GetParameterValue("@oIdentity"), 0L, "");
                data["RequestKey"] = returnKey;
            }

            return setResponse();
        }

        /// <summary>
        /// Insert tRequestDefSpec
        /// <param name="request">[parms][sessionKey][specSheet]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject insertSpecSheet(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            int returnKey;
            // specSheet must already carry its parent's RequestDefKey and the FieldSetKey of the
            // spec field set. Subject and Description are bound as VarChar with sizes 200 and 500.
            ASObject specSheet = (ASObject)parms["specSheet"];

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(specSheet["RequestDefKey"]));
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(specSheet["FieldSetKey"]));
            d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(specSheet["Subject"]));
            d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(specSheet["Description"]));
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);

            d.ExecNonQuery("sptRequestDefSpecInsert");
            // ReturnValue is consulted only when d.ErrorCount is zero. A -1 adds the "could not be
            // added" message, and other negative values add nothing.
            if (Convert.ToDouble(d.ErrorCount) == 0)
            {
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        u.ErrorAdd("This value could not be added");
                    }
                }
                else
                {
                    returnKey = (int)u.OverrideBlank(d.GetParameterValue("@oIdentity"), 0L, "");
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Update tRequestDef
        /// <param name="request">[parms][sessionKey][requestDef]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject updateProjectRequest(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            ASObject requestDef = (ASObject)parms["requestDef"];

            // deleteSpecList and deleteTypeList are read through u.OverrideBlank with false. They
            // decide whether the selectable spec list and the deliverable-type list are cleared
            // after the update.
            bool deleteSpecList = u.OverrideBlank(parms["deleteSpecList"], false, "");
            bool deleteTypeList = u.OverrideBlank(parms["deleteTypeList"], false, "");

            // The key of the row to update comes from inside requestDef, not from a top-level
            // parameter. It is read with a 0L fallback and cast to int.
            int requestDefKey = (int)u.OverrideBlank(requestDef["RequestDefKey"], 0L, "");

            try
            {
                d.RemoveParameters();
                d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(userKey));
                d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(requestDef["RequestName"]));
                // Unlike insertProjectRequest, the update sends back the FieldSetKey held in the
                // client object; no new field set is requested here.
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(requestDef["FieldSetKey"]));
                d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(requestDef["RequestPrefix"]));
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(requestDef["Description"]));
                d.AddParameter("@ProjectDescription", SqlDbType.Text, int.MaxValue, u.DBValue(requestDef["ProjectDescription"]));
                d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(requestDef["NextRequestNum"]));
                d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayProjectFields"]));
                d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayClientProjNbr"]));
                d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectName"]));
                d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectDescription"]));
                d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequesterToProjectTeam"]));
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(requestDef["SendConfirmation"]));
                d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(requestDef["ConfirmationMessage"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(requestDef["Active"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(requestDef["UseDefaultNameAndEmail"]));
                d.AddParameter("@MinDays", u.DBValue(requestDef["MinDays"]));
                d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayCampaign"]));
                // The parameter here is named @PrintSpecOnSeparatePages, whereas the insert and
                // copy calls pass the same field as @PrintSpecOnSepPages.
                d.AddParameter("@PrintSpecOnSeparatePages", SqlDbType.TinyInt, 16, u.DBValue(requestDef["PrintSpecOnSeparatePages"]));
                d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(requestDef["TemplateProjectNumber"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["SendForApprovalEmailSubject"]));
                d.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DisplayDivisionProduct"], 0L, ""));
                d.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["RequireAttachments"], 0L, ""));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ClientEmailSubject"]));
                d.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["SelectSpecAddList"], 0L, ""));
                // HideDueDate and, further down, RestrictAfterApproval are sent only by the
                // update; the insert and copy calls pass neither.
                d.AddParameter("@HideDueDate", SqlDbType.TinyInt, 1, u.OverrideBlank(requestDef["HideDueDate"], 0L, ""));
                d.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["IncludesDeliverables"], 0L, ""));
                d.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DeliverableTypeList"], 0L, ""));
                d.AddParameter("@NotifyUsersWhenSentForReview", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["NotifyUsersWhenSentForReview"], 1L, ""));
                d.AddParameter("@EmailOnProjectCreate", u.OverrideBlank(requestDef["EmailOnProjectCreate"], 0L, ""));
                d.AddParameter("@RestrictAfterApproval", u.OverrideBlank(requestDef["RestrictAfterApproval"], 0L, ""));
                d.AddParameter("@CancelEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["CancelEmailSubject"]));
                d.AddParameter("@SendIndividualApprovedEmails", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["SendIndividualApprovedEmails"], 1L, ""));
                d.ExecNonQuery("sptRequestDefUpdate");
            }
            catch (Exception ex)
            {
                // As in insertProjectRequest, a thrown exception is recorded and execution still
                // falls through to the ReturnValue checks.
                appendError(ex.Message, "row");
            }

            // The list deletions run only when ReturnValue is zero or positive. A -1 or -2 result
            // leaves both lists untouched, even when the flags are set.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    u.ErrorAdd("This value could not be updated");
                }
                if (d.ReturnValue == -2)
                {
                    appendError("-2", "requestDef");
                }
            }
            else
            {
                // Each flag removes every row of its list for this requestDefKey. The two deletes
                // are independent, so either, both or neither may run.
                if (deleteSpecList)
                {
                    // delete all tRequestDefListSpec
                    d.RemoveParameters();
                    d.AddParameter("@RequestDefKey", requestDefKey);
                    d.ExecNonQuery("sptRequestDefListSpecDeleteAll");
                }
                if (deleteTypeList)
                {
                    // delete all tRequestDefListType
                    d.RemoveParameters();
                    d.AddParameter("@RequestDefKey", requestDefKey);
                    d.ExecNonQuery("sptRequestDefListTypeDeleteAll");
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Update tRequestDefSpec
        /// <param name="request">[parms][sessionKey][specSheet]</param>
        /// <returns>[response]</returns>
        /// </summary>
        public ASObject updateSpecSheet(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            ASObject specSheet = (ASObject)parms["specSheet"];

            d.RemoveParameters();
            // Both the spec row key and its parent RequestDefKey are sent, together with
            // FieldSetKey, Subject and Description, all taken from the client object.
            d.AddParameter("@RequestDefSpecKey", SqlDbType.Int, 16, u.DBValue(specSheet["RequestDefSpecKey"]));
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(specSheet["RequestDefKey"]));
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(specSheet["FieldSetKey"]));
            d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(specSheet["Subject"]));
            d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(specSheet["Description"]));

            d.ExecNonQuery("sptRequestDefSpecUpdate");
            // Only -1 is mapped to a message, and only when d.ErrorCount converts to zero.
            if (Convert.ToDouble(d.ErrorCount) == 0)
            {
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        u.ErrorAdd("This value could not be updated");
                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Update tRequestDefSpec.DisplayOrder
        /// <param name="request">[parms][sessionKey][requestDefKey][dragKey][displayOrder]</param>
        /// <returns>[response][list]</returns>
        /// </summary>
        public ASObject updateSpecSheetDisplayOrder(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // The dragged spec key and the display order it was dropped at are sent together with
            // the parent key. The table that sptRequestDefSpecUpdateDisplayOrder returns is passed
            // to addTable as "list".
            d.AddParameter("@RequestDefKey", parms["requestDefKey"]);
            d.AddParameter("@InsertedRequestDefSpecKey", parms["dragKey"]);
            d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"]);

            addTable(d.ExecuteDataTable("sptRequestDefSpecUpdateDisplayOrder"), "list");
            return setResponse();
        }

        /// <summary>
        /// Add selected tRequestDefSpecs
        /// <param name="request">[parms][sessionKey][requestDefKey][addData]</param>
        /// <returns>[response][addSheets]</returns>
        /// </summary>
        public ASObject addSelectedSpecSheets(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // requestDefKey is converted to Int64 but bound as SqlDbType.Int below. addData is
            // expected to be an array of ASObjects, each carrying a FieldSetKey.
            long requestDefKey = Convert.ToInt64(parms["requestDefKey"]);
            Array addData = (Array)parms["addData"];

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
            // The definition is read first to find out whether SelectSpecAddList is already set.
            DataRow dr = d.ExecuteDataRow("sptRequestDefGet");
            // When the flag reads as 0, an inline UPDATE sets it to 1 before any list rows are
            // added.
            if (u.OverrideBlank(dr["SelectSpecAddList"], 0L, "") == 0)
            {
                // set the SelectSpecAddList field to true
                string sql;
                d.RemoveParameters();
                // This parameter is bound as the string form of the key, unlike the typed Int
                // binding used for the procedure calls.
                d.AddParameter("@requestDefKey", requestDefKey.ToString());
                sql = "UPDATE tRequestDef set SelectSpecAddList = 1 Where RequestDefKey = @requestDefKey";
                d.ExecNonQuery(CommandType.Text, sql, true);
            }

            // Each selected field set gets its own sptRequestDefListSpecInsert. A -1 return
            // records code "-4" under "row", and the loop continues with the next item.
            foreach (ASObject newItemObj in addData)
            {
                d.RemoveParameters();
                d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newItemObj["FieldSetKey"]);
                d.ExecNonQuery("sptRequestDefListSpecInsert");

                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-4", "row");
                    }
                }
            }

            // The whole list is read again after the inserts and returned under "addSheets", the
            // same key getRequestByKey uses. The response therefore reflects every attached row,
            // not only the newly added ones.
            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", requestDefKey);

            data.Add("addSheets", d.ExecuteDataTable("sptRequestDefListSpecGet"));

            return setResponse();
        }

        /// <summary>
        /// Get the list of available tDeliverableTypes for a tRequestDef
        /// <param name="request">[parms][sessionKey]</param>
        /// <returns>[response][delivTypes]</returns>
        /// </summary>
        public ASObject getAvailableDeliverableTypes(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Active", 1);
            // Only the company's active deliverable types are offered, and the table goes to
            // addTable under "delivTypes".
            addTable(d.ExecuteDataTable("sptDeliverableTypeGetList"), "delivTypes");

            return setResponse();
        }

        /// <summary>
        /// Add selected tRequestDefListTypes
        /// <param name="request">[parms][sessionKey][requestDefKey][addData]</param>
        /// <returns>[response][addTypes]</returns>
        /// </summary>
        public ASObject addSelectedDeliverableTypes(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            long requestDefKey = Convert.ToInt64(parms["requestDefKey"]);
            Array addData = (Array)parms["addData"];

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
            DataRow dr = d.ExecuteDataRow("sptRequestDefGet");
            // This mirrors addSelectedSpecSheets using the DeliverableTypeList flag: when the flag
            // reads 0, an inline UPDATE sets it to 1 before the type rows are inserted.
            if (u.OverrideBlank(dr["DeliverableTypeList"], 0L, "") == 0)
            {
                // set the DeliverableTypeList field to true
                string sql;
                d.RemoveParameters();
                d.AddParameter("@requestDefKey", requestDefKey.ToString());
                sql = "UPDATE tRequestDef set DeliverableTypeList = 1 Where RequestDefKey = @requestDefKey";
                d.ExecNonQuery(CommandType.Text, sql, true);
            }

            // Each DeliverableTypeKey gets its own insert. A -1 records "-4" under "row", and the
            // loop moves on.
            foreach (ASObject newItemObj in addData)
            {
                d.RemoveParameters();
                d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey);
                d.AddParameter("@DeliverableTypeKey", SqlDbType.Int, 16, newItemObj["DeliverableTypeKey"]);
                d.ExecNonQuery("sptRequestDefListTypeInsert");

                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-4", "row");
                    }
                }
            }

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", requestDefKey);

            // The list is read again and placed under "addTypes", the same key getRequestByKey
            // uses.
            data.Add("addTypes", d.ExecuteDataTable("sptRequestDefListTypeGet"));

            return setResponse();
        }

        /// <summary>
        /// Remove tRequestDefListType
        /// <param name="request">[parms][sessionKey][requestDefTypeListKey]</param>
        /// <returns>[response][requestDefTypeListKey]</returns>
        /// </summary>
        public ASObject deleteRequestDefListType(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // This follows the same echo pattern as deleteRequestDefListSpec: the parsed key is
            // sent to the delete and returned under data["requestDefTypeListKey"] whatever the
            // outcome.
            long requestDefTypeListKey = u.OverrideBlank(parms["requestDefTypeListKey"], (long)0, "");

            d.RemoveParameters();
            d.AddParameter("@RequestDefTypeListKey", requestDefTypeListKey);

            d.ExecNonQuery("sptRequestDefListTypeDelete");

            data["requestDefTypeListKey"] = requestDefTypeListKey;

            return setResponse();
        }

        /// <summary>
        /// Copy a tRequestDef and its associated fields and fks 
        /// <param name="request">[parms][sessionKey][copyRequestKey]</param>
        /// <returns>[response][RequestKey]</returns>
        /// </summary>
        public ASObject copyProjectRequest(ASObject request)
        {
            if (!initRequest(request, true))
                return response;
            if (!checkAccess("", 0, "adminsetup_projrequest", true))
                return setResponseAccessDenied();

            // The source key is read through u.OverrideBlank with 0L and cast to int. It is used
            // for every read from the source definition below.
            int copyRequestKey = (int)u.OverrideBlank(parms["copyRequestKey"], (long)0, "");

            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, copyRequestKey);
            // The source row becomes an ASObject. Its FieldSetKey is kept so the field set fields
            // can be copied later, and its SelectSpecAddList decides whether the selectable spec
            // list is copied.
            ASObject requestDef = getASObjectFromDataRow(d.ExecuteDataRow("sptRequestDefGet"));
            long origFieldSetKey = Convert.ToInt64(requestDef["FieldSetKey"]);
            bool selectSpecAddList = false;
            // Only a value of exactly 1 counts as set; any other value leaves selectSpecAddList
            // false.
            if (u.OverrideBlank(requestDef["SelectSpecAddList"], 0L, "") == 1)
            {
                selectSpecAddList = true;
            }

            //get new field set key
            CFManager cf = new CFManager();
            int returnKey;
            // The copy gets a newly requested field set key, whereas the spec sheets copied below
            // keep pointing at the source's field sets.
            long newFieldSetKey = cf.GetNewFieldSetKey("RequestDef", companyKey, "RequestDef", userKey);
            // The name and prefix are derived from the source. For example, a name "Print Job"
            // with prefix "PJ" becomes "Copy Of Print Job" and "CO_PJ". The prefix is bound as
            // VarChar with size 20, the same as on insert.
            string newRequestName = "Copy Of " + u.OverrideBlank(requestDef["RequestName"], "");
            string newRequestPrefix = "CO_" + u.OverrideBlank(requestDef["RequestPrefix"], "");
            string sql;
            try
            {
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(userKey));
                d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(newRequestName));
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newFieldSetKey);
                d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(newRequestPrefix));
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(requestDef["Description"]));
                d.AddParameter("@ProjectDescription", SqlDbType.Text, int.MaxValue, u.DBValue(requestDef["ProjectDescription"]));
                // NextRequestNum restarts at 1 for the copy instead of continuing the source's
                // numbering.
                d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(1));
                d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayProjectFields"]));
                d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayClientProjNbr"]));
                d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectName"]));
                d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequireProjectDescription"]));
                d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(requestDef["RequesterToProjectTeam"]));
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(requestDef["SendConfirmation"]));
                d.AddParameter("@ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(requestDef["ConfirmationMessage"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(requestDef["Active"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(requestDef["UseDefaultNameAndEmail"]));
                d.AddParameter("@MinDays", u.DBValue(requestDef["MinDays"]));
                d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(requestDef["DisplayCampaign"]));
                d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(requestDef["PrintSpecOnSeparatePages"]));
                d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(requestDef["TemplateProjectNumber"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["SendForApprovalEmailSubject"]));
                d.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DisplayDivisionProduct"], 0L, ""));
                d.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["RequireAttachments"], 0L, ""));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(requestDef["ClientEmailSubject"]));
                // The parameter list ends at DeliverableTypeList, plus the output key; the fields
                // that insertProjectRequest sends after DeliverableTypeList are not passed by this
                // call.
                d.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["SelectSpecAddList"], 0L, ""));
                d.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["IncludesDeliverables"], 0L, ""));
                d.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, u.OverrideBlank(requestDef["DeliverableTypeList"], 0L, ""));
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                d.ExecNonQuery("sptRequestDefInsert");
            }
            catch (Exception ex)
            {
                // Unlike insertProjectRequest, an exception here returns at once, so no dependent
                // rows are copied for a definition that failed to insert.
                appendError(ex.Message, "row");
                return setResponse();
            }

            // A negative return also ends the copy early. A -1 or -2 is recorded under "row" and
            // nothing further is copied, because the new key is only known after a non-negative
            // return.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    appendError("-1", "row");
                }
                if (d.ReturnValue == -2)
                {
                    appendError("-2", "row");
                }
                return setResponse();
            }
            else
            {
                // returnKey, the new definition's key, becomes the EntityKey or RequestDefKey of
                // every copied child row below.
                returnKey = (int)u.OverrideBlank(d.GetParameterValue("@oIdentity"), 0L, "");
                data["RequestKey"] = returnKey;
            }

            #region copy tSecurityAccess
            // copy tSecurityAccess
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Entity", "tRequestDef");
            d.AddParameter("@EntityKey", copyRequestKey);
            // The source's assigned security rows are read, and each is inserted again for the new
            // definition, in group form or user form depending on the row's SecurityEntity.
            Array securityAccessGetAssignedArray = u.getArrayFromDataTable(d.ExecuteDataTable("sptSecurityAccessGetAssigned"));
            foreach (ASObject securityAccessGetAssignedArrayItem in securityAccessGetAssignedArray)
            {
                // Rows whose SecurityEntity is "tSecurityGroup" are copied as group entries, and
                // this call passes no @UserKey parameter.
                if (securityAccessGetAssignedArrayItem["SecurityEntity"].ToString() == "tSecurityGroup")
                {
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@Entity", "tRequestDef");
                    d.AddParameter("@EntityKey", returnKey);
                    d.AddParameter("@SecurityGroupKey", securityAccessGetAssignedArrayItem["SecurityGroupKey"]);
                    d.ExecNonQuery("sptSecurityAccessInsert");
                }
                else
                {
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@Entity", "tRequestDef");
                    d.AddParameter("@EntityKey", returnKey);
                    d.AddParameter("@SecurityGroupKey", 0L);
                    // For every other row, @SecurityGroupKey is 0 and @UserKey takes the value of
                    // the row's SecurityGroupKey column.
                    d.AddParameter("@UserKey", securityAccessGetAssignedArrayItem["SecurityGroupKey"]);
                    d.ExecNonQuery("sptSecurityAccessInsert");
                }
            }
            #endregion

            #region copy tRequestDefSpec
            d.RemoveParameters();
            d.AddParameter("@RequestDefKey", copyRequestKey);
            // Spec sheets are copied one row at a time with the new parent key but the same
            // FieldSetKey, Subject and Description. The copied rows therefore reference the
            // source's field sets rather than duplicates of them.
            Array specSheets = u.getArrayFromDataTable(d.ExecuteDataTable("sptRequestDefSpecGetList"));
            foreach (ASObject specSheetItem in specSheets)
            {
                d.RemoveParameters();
                d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(returnKey));
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(specSheetItem["FieldSetKey"]));
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(specSheetItem["Subject"]));
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(specSheetItem["Description"]));
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                d.ExecNonQuery("sptRequestDefSpecInsert");
                // A -1 from a spec insert records "-3" under "row", and the loop continues with
                // the remaining sheets.
                if (Convert.ToDouble(d.ErrorCount) == 0)
                {
                    if (d.ReturnValue < 0)
                    {
                        if (d.ReturnValue == -1)
                        {
                            appendError("-3", "row");
                        }
                    }
                }
            }
            #endregion

            #region copy tApprovalStepDef
            // The approval steps are read with the same query text as getApprovalSteps, bound to
            // @copyRequestKey. The computed ActionText and Users columns are not read by the copy.
            d.RemoveParameters();
            d.AddParameter("@copyRequestKey", copyRequestKey);
            sql = " SELECT * ";
            sql += " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText ";
            sql += " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey ";
            sql += " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users ";
            sql += " from tApprovalStepDef asd (nolock) WHERE Entity = 'ProjectRequest' and EntityKey = @copyRequestKey ";
            sql += " Order By asd.DisplayOrder";
            Array approvalSteps = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, sql));
            foreach (ASObject approvalStep in approvalSteps)
            {
                // The source step key is saved before the parameters are rebuilt, because after
                // the insert it is needed to find that step's user and notify definitions.
                object origApprovalStepDefKey = approvalStep["ApprovalStepDefKey"];
                d.RemoveParameters();
                // Each step is inserted for the new definition with the source row's Entity,
                // Subject, Action, Instructions, EnableRouting, AllApprove, DaysToApprove,
                // ApprovalUsers and NotifyUsers values.
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(approvalStep["Entity"]));
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(returnKey));
                d.AddParameter("@Subject", u.DBValue(approvalStep["Subject"]));
                d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(approvalStep["Action"]));
                d.AddParameter("@Instructions", u.DBValue(approvalStep["Instructions"]));
                d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(approvalStep["EnableRouting"]));
                d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(approvalStep["AllApprove"]));
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(approvalStep["DaysToApprove"]));
                d.AddParameter("@ApprovalUsers", u.DBValue(approvalStep["ApprovalUsers"]));
                d.AddParameter("@NotifyUsers", u.DBValue(approvalStep["NotifyUsers"]));
                d.ExecNonQuery("sptApprovalStepDefInsert");

                // A -1 records "-4" under "row" and skips that step's users and notifications; the
                // next step is still copied.
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-4", "row");
                    }
                }
                else
                {
                    #region tApprovalStepUserDef
                    long newApprovalStepDefKey;
                    // The new step's key is read from @oIdentity and converted to Int64. The user
                    // and notify rows copied below attach to this key.
                    newApprovalStepDefKey = Convert.ToInt64(d.GetParameterValue("@oIdentity"));
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@ApprovalStepDefKey", origApprovalStepDefKey);
                    // The assigned users are read from the source step and inserted under the new
                    // step key. They are renumbered 1, 2, 3 in the order returned instead of
                    // keeping their stored DisplayOrder.
                    Array approvalStepUserDefs = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepUserDefGetList"));
                    int displayOrder = 1;
                    foreach (ASObject approvalStepUserDefsItem in approvalStepUserDefs)
                    {
                        d.RemoveParameters();
                        d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(newApprovalStepDefKey));
                        d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(approvalStepUserDefsItem["AssignedUserKey"]));
                        d.AddParameter("@DisplayOrder", displayOrder);
                        // Entity is taken from the source row, with "User" given to
                        // u.OverrideBlank as the fallback.
                        d.AddParameter("@Entity", u.OverrideBlank(approvalStepUserDefsItem["Entity"], "User"));
                        d.ExecNonQuery("sptApprovalStepUserDefInsert");
                        displayOrder++;
                        // The check comes after the displayOrder increment, so numbering advances
                        // even when an insert returns -1 (recorded as "-5").
                        if (d.ReturnValue < 0)
                        {
                            if (d.ReturnValue == -1)
                            {
                                appendError("-5", "row");
                            }
                        }
                    }
                    #endregion
                    #region tApprovalStepNotifyDef
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@ApprovalStepDefKey", origApprovalStepDefKey);
                    // Notify definitions follow the same pattern, with displayOrder reset to 1;
                    // for example, a step with three notify users gets orders 1, 2 and 3 under the
                    // new key.
                    Array approvalStepNotifyDefs = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepNotifyDefGetList"));
                    displayOrder = 1;
                    foreach (ASObject approvalStepNotifyDefsItem in approvalStepNotifyDefs)
                    {
                        d.RemoveParameters();
                        d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(newApprovalStepDefKey));
                        d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(approvalStepNotifyDefsItem["AssignedUserKey"]));
                        d.AddParameter("@DisplayOrder", displayOrder);
                        d.AddParameter("@Entity", u.OverrideBlank(approvalStepNotifyDefsItem["Entity"], "User"));
                        d.ExecNonQuery("sptApprovalStepNotifyDefInsert");
                        displayOrder++;

                        if (d.ReturnValue < 0)
                        {
                            if (d.ReturnValue == -1)
                            {
                                appendError("-5", "row");
                            }
                        }
                    }
                    #endregion
                }
            }
            #endregion

            #region copy tFieldSetField
            // The source field set's fields are copied into the new field set, one parameterized
            // inline INSERT per field, keeping each FieldDefKey and DisplayOrder; both field sets
            // then reference the same field definitions.
            d.RemoveParameters();
            d.AddParameter("@FieldSetKey", origFieldSetKey);
            Array origFieldsetFields = u.getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"));
            foreach (ASObject origFieldSetField in origFieldsetFields)
            {
                // sql is reset on every pass because the INSERT text is appended with +=. Without
                // the reset, each later statement would contain the earlier INSERTs as well.
                sql = "";
                d.RemoveParameters();
                d.AddParameter("@fieldSetKey", newFieldSetKey);
                d.AddParameter("@fieldDefKey", origFieldSetField["FieldDefKey"]);
                d.AddParameter("@displayOrder", origFieldSetField["DisplayOrder"]);
                sql += "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (@fieldSetKey,@fieldDefKey,@displayOrder)";
                d.ExecNonQuery(CommandType.Text, sql, true);
            }
            #endregion

            // The selectable spec list is copied only when the source's SelectSpecAddList was 1.
            // The new definition already received the same flag value in its insert.
            if (selectSpecAddList)
            {
                #region copy tRequestDefListSpec
                d.RemoveParameters();
                d.AddParameter("@RequestDefKey", copyRequestKey);
                Array selectSpecAddListArray = u.getArrayFromDataTable(d.ExecuteDataTable("sptRequestDefListSpecGet"));
                foreach (ASObject selectSpecAddListArrayItem in selectSpecAddListArray)
                {
                    d.RemoveParameters();
                    d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, returnKey);
                    d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, selectSpecAddListArrayItem["FieldSetKey"]);
                    // Each list entry is inserted again with the new key, and a -1 records "-4"
                    // under "row".
                    d.ExecNonQuery("sptRequestDefListSpecInsert");
                    if (d.ReturnValue < 0)
                    {
                        if (d.ReturnValue == -1)
                        {
                            appendError("-4", "row");
                        }
                    }
                }
                #endregion
            }

            // The response carries data["RequestKey"] plus any codes recorded along the way: -1 or
            // -2 for the definition, -3 for spec sheets, -4 for approval steps and list entries,
            // and -5 for step users and notifications.
            return setResponse();
        }
    }
}
