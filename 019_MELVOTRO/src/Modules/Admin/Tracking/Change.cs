/*
 * Serves remote requests that manage change request definitions for a company: listing, reading,
 * creating, updating, deleting and copying them, along with the security groups assigned to each
 * one. Every public method first calls initRequest and then checkAccess against
 * "adminsetup_changerequest", returns early when either fails, and otherwise ends with
 * setResponse. Request values are read from parms, results are written into data or response, and
 * problems are recorded with appendError before the reply is built. Within a method, calls such as
 * sptChangeDefGet or sptSecurityAccessInsert run one after another on the shared d member, each
 * after its own RemoveParameters and AddParameter sequence. copyChangeDef chains the most calls:
 * it duplicates a definition's security assignments, its approval steps with their users, and its
 * field set fields under the new key.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Tracking
{
    /// <summary>
    /// Derives from RemoteObjectHandler, whose inherited members (initRequest, checkAccess, parms,
    /// data, response, companyKey, userKey, setResponse, appendError) carry each request's input,
    /// output and errors between the checks, the calls and the reply.
    /// </summary>
    public class Change : RemoteObjectHandler
    {
        #region Change Requests

        /// <summary>
        /// method for loading Change Requests
        /// </summary>
        public ASObject loadChangeRequests(ASObject request)
        {
            // If initRequest fails, the response it prepared is returned as is, and the access
            // check and every later step are skipped.
            if (!initRequest(request, true, false)) { return response; }

            // Callers that fail the adminsetup_changerequest check get the access-denied response
            // instead of the list.
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            // The three packages named below are set up into data only when loaded("loaded") is
            // false; otherwise the reply carries just the list.
            if (!loaded("loaded"))
            {
                string packagesNeeded = "adminsetup_billing,cm_editcontacts,adminsetup_changerequest";
                string organizationLevelsNeeded = "";

                packageSetup(data, "", packagesNeeded, organizationLevelsNeeded, "", "");
            }
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            // Only the company key is given a value; @Active and @UserKey are sent as DBNull, so
            // the list call receives nulls for both instead of a filter value.
            d.AddParameter("@Active", DBNull.Value);
            d.AddParameter("@UserKey", DBNull.Value);
            
            // The result table is added under the name "list".
            addTable(d.ExecuteDataTable("sptChangeDefGetList"), "list", "");


            return setResponse();
        }

        /// <summary>
        /// method for loading a Change Request by Key
        /// </summary>
        public ASObject getChangeRequestByKey(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }
            // The key comes from parms["changeKey"], with -1 as the OverrideBlank argument, and
            // the same key feeds both lookups below.
            int changeKey = (int)u.OverrideBlank(parms["changeKey"], -1);

            d.RemoveParameters(false);
            d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, changeKey);
            // The single definition row is converted to an ASObject and stored under "changeDef".
            data.Add("changeDef", getASObjectFromDataRow(d.ExecuteDataRow("sptChangeDefGet")));

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            // Security assignments are looked up by the entity name "tChangeDef" plus the key,
            // which is the same pair that addSecurityAccess, deleteSecurityAccess and
            // copyChangeDef use when they write them.
            d.AddParameter("@Entity", "tChangeDef");
            d.AddParameter("@EntityKey", changeKey);

            data.Add("securityGroups", d.ExecuteDataTable("sptSecurityAccessGetAssigned"));

            return setResponse();
        }

        #region Security

        /// <summary>
        /// method for getting security groups
        /// </summary>
        public ASObject getAvailableSecurityList(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            // existingSecurityGroups holds the groups the client already has as assigned; each
            // element is cast to ASObject in the loop, so the array must contain ASObject items.
            Array existingSecurityGroups = (Array)parms["existingSecurityGroups"];

            // Keys are stored as "sg" plus the group key, so group 5 becomes "sg5", and the lookup
            // in the second loop builds the identical string.
            Hashtable existingGroups = new Hashtable();
            foreach (ASObject existing in existingSecurityGroups)
            {
                string securityGroupKey = "sg" + u.OverrideBlank(existing["SecurityGroupKey"], 0).ToString();
                // Hashtable.Add throws on a duplicate key, so this check lets the client send the
                // same group twice without failing.
                if (!existingGroups.Contains(securityGroupKey))
                {
                    existingGroups.Add(securityGroupKey, true);
                }
            }

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            // The company list is requested with @Active set to 1.
            d.AddParameter("@Active", 1);

            Array all = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"));

            ArrayList filtered = new ArrayList();
            foreach (ASObject sg in all)
            {
                // Example: if the existing groups are 5 and 9 and the company groups are 5, 7 and
                // 9, only group 7 passes this check and is returned.
                if (!existingGroups.Contains("sg" + u.OverrideBlank(sg["SecurityGroupKey"], 0).ToString()))
                {
                    // Each remaining group is returned as a new object with view rights only
                    // (CanView 1, CanEdit 0, label "view only"); any other columns of the source
                    // row are dropped.
                    ASObject newGroup = new ASObject();
                    newGroup["SecurityGroupKey"] = u.OverrideBlank(sg["SecurityGroupKey"], 0);
                    newGroup["GroupName"] = u.OverrideBlank(sg["GroupName"]);
                    newGroup["CanView"] = 1;
                    newGroup["CanEdit"] = 0;
                    newGroup["EditLabel"] = "view only";
                    filtered.Add(newGroup);
                }
            }

            // The filtered array is written straight to response["SecurityGroups"], not into data.
            response["SecurityGroups"] = filtered.ToArray();

            return setResponse();
        }

        /// <summary>
        /// method for adding security group to change Request
        /// </summary>
        public ASObject addSecurityAccess(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            // separate the values
            string securityGroupKeysString = parms["securityGroupKeys"].ToString();
            // A pipe-separated string such as "3|8|12" yields three keys and three insert calls;
            // an empty string still yields one empty element, so one call is made with an empty
            // key.
            string[] securityGroupKeys = securityGroupKeysString.Split('|');

            // now loop through them
            foreach (string securityGroupKey in securityGroupKeys)
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@Entity", "tChangeDef");
                // Every insert in the loop uses the same changeDefKey from parms; only the
                // security group key changes per iteration.
                d.AddParameter("@EntityKey", parms["changeDefKey"]);
                d.AddParameter("@SecurityGroupKey", securityGroupKey);
                d.ExecNonQuery("sptSecurityAccessInsert");
            }
                       
            return setResponse();
        }

        /// <summary>
        /// method for deleting security group from change Request
        /// </summary>
        public ASObject deleteSecurityAccess(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Entity", "tChangeDef");
            d.AddParameter("@EntityKey", parms["changeDefKey"]);
            // Each call removes one group, identified by the change definition key and the group
            // key taken from parms.
            d.AddParameter("@SecurityGroupKey", parms["securityGroupKey"]);
            d.ExecNonQuery("sptSecurityAccessDelete");
            if (d.ReturnValue < 0)
            {
                // A return value of -1 is reported as error code "-20" on "row"; other negative
                // values add no error.
                if (d.ReturnValue == (-1))
                {
                    appendError("-20", "row");
                }
            }

            return setResponse();
        }

        #endregion

        /// <summary>
        /// method for saving new Change Request
        /// </summary>
        public ASObject insertChangeRequest(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            // The whole definition arrives as one ASObject under parms["changeDef"], and its
            // fields are copied into the parameters below.
            ASObject newChangeRequest = (ASObject)parms["changeDef"];
            CFManager mrCF = new CFManager();
            // A new field set key is obtained from CFManager before the insert and passed as
            // @FieldSetKey, so the new definition is created already linked to its own field set.
            long fieldSetKey = mrCF.GetNewFieldSetKey("ChangeDef", companyKey, "ChangeDef", userKey);

            try
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, u.DBValue(newChangeRequest["ChangeName"]));
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, fieldSetKey);
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(newChangeRequest["Description"]));
                d.AddParameter("@ShowSpecs", SqlDbType.VarChar, 500, u.DBValue(newChangeRequest["ShowSpecs"]));
                d.AddParameter("@ShowProjectCF", SqlDbType.VarChar, 500, u.DBValue(newChangeRequest["ShowProjectCF"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(newChangeRequest["Active"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["SendForApprovalEmailSubject"]));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ClientEmailSubject"]));
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(newChangeRequest["SendConfirmation"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(newChangeRequest["UseDefaultNameAndEmail"]));
                d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ApproveStepSubject"]));
                d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, u.DBValue(newChangeRequest["SendPRTeamNotify"]));
                // @oIdentity is an output parameter; it is read after the call to get the key of
                // the new row.
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);

                d.ExecNonQuery("sptChangeDefInsert");
            }
            catch (Exception z)
            {
                // A thrown exception is recorded with its message, and execution still continues
                // to the return-value check below.
                appendError(z.Message, "row");
            }

            // -1 passes a fixed message to u.ErrorAdd, -2 appends code "-2" under "changeDef", and
            // any other negative value adds nothing.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == (-1))
                {
                    u.ErrorAdd("This value could not be updated");
                }
                if (d.ReturnValue == (-2))
                {
                    appendError("-2", "changeDef");
                }
            }
            else
            {
                // On success the new key is returned to the client as data["ChangeKey"].
                int changeKey = Convert.ToInt32(d.GetParameterValue("@oIdentity"));
                data["ChangeKey"] = changeKey;
            }
                        
            return setResponse();
        }

        /// <summary>
        /// method for updating change Request
        /// </summary>
        public ASObject updateChangeRequest(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }

            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            ASObject newChangeRequest = (ASObject)parms["changeDef"];
            // Convert.ToInt32 turns a null ChangeDefKey into 0, so an object without a key reaches
            // the update with key 0.
            int changeDefKey = Convert.ToInt32(newChangeRequest["ChangeDefKey"]);

            try
            {
                d.RemoveParameters(false);
                d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, changeDefKey);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, u.DBValue(newChangeRequest["ChangeName"]));
                // Unlike insertChangeRequest, the field set key is taken from the client's object
                // instead of being newly created.
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(newChangeRequest["FieldSetKey"]));
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(newChangeRequest["Description"]));
                d.AddParameter("@ShowSpecs", SqlDbType.TinyInt, 16, u.DBValue(newChangeRequest["ShowSpecs"]));
                d.AddParameter("@ShowProjectCF", SqlDbType.TinyInt, 16, u.DBValue(newChangeRequest["ShowProjectCF"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(newChangeRequest["Active"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["SendForApprovalEmailSubject"]));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ClientEmailSubject"]));
                d.AddParameter("@SendConfirmation", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["SendConfirmation"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(newChangeRequest["UseDefaultNameAndEmail"]));
                d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, u.DBValue(newChangeRequest["ApproveStepSubject"]));
                d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, u.DBValue(newChangeRequest["SendPRTeamNotify"]));

                d.ExecNonQuery("sptChangeDefUpdate");
            }
            catch (Exception z)
            {
                appendError(z.Message, "row");
            }

            // Uses the same codes as the insert, except that -2 is reported under "requestDef".
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == (-1))
                {
                    u.ErrorAdd("This value could not be updated");
                }
                if (d.ReturnValue == (-2))
                {
                    appendError("-2", "requestDef");
                }
            }
            
            
            return setResponse();
        }

        /// <summary>
        /// method for deleting change Request
        /// </summary>
        public ASObject deleteChangeDef(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }
            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            d.RemoveParameters(false);
            // The definition is deleted using only the key from parms; no company key is passed to
            // this call.
            d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, parms["changeDefKey"]);
            d.ExecNonQuery("sptChangeDefDelete");
            // The field set delete runs only when the definition delete did not return a negative
            // value, so a failed delete never reaches spCF_tFieldSetDelete.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == (-1))
                {
                    appendError("-1", "row");
                }
            }
            else
            {
                d.RemoveParameters(false);
                // The field set key comes from parms["fieldSetKey"], as sent by the client, and
                // not from the deleted row; 0 is the OverrideBlank argument.
                d.AddParameter("@FieldSetKey", u.OverrideBlank(parms["fieldSetKey"], 0));
                d.ExecNonQuery("spCF_tFieldSetDelete");
            }
            return setResponse();
        }

        /// <summary>
        /// method for copying change Request
        /// </summary>
        public ASObject copyChangeDef(ASObject request)
        {
            if (!initRequest(request, true, false)) { return response; }

            if (!checkAccess("", 0, "adminsetup_changerequest", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }

            // copyChangeDefKey names the source definition. It stays in use after the new row
            // exists, for reading the source's security, approval steps and users.
            int copyChangeDefKey = Convert.ToInt32(parms["copyChangeDefKey"]);

            d.RemoveParameters(false);
            d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, copyChangeDefKey);
            // The source row supplies every copied column. Its FieldSetKey is saved because the
            // field list is read from the old set at the end.
            ASObject changeDefData = getASObjectFromDataRow(d.ExecuteDataRow("sptChangeDefGet"));

            long oldFieldSetKey = Convert.ToInt64(changeDefData["FieldSetKey"]);

            CFManager mrCF = new CFManager();
            // A fresh field set key is created so that the copy does not share the source's field
            // set.
            long newFieldSetKey = mrCF.GetNewFieldSetKey("ChangeDef", companyKey, "ChangeDef", userKey);
                       
            // The copy is named after the source; for example, "Design Review" becomes "Copy Of
            // Design Review".
            string title = "Copy Of " + u.OverrideBlank(changeDefData["ChangeName"], "");

            try
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, u.DBValue(title));
                d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newFieldSetKey);
                d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(changeDefData["Description"]));
                d.AddParameter("@ShowSpecs", SqlDbType.VarChar, 500, u.DBValue(changeDefData["ShowSpecs"]));
                d.AddParameter("@ShowProjectCF", SqlDbType.VarChar, 500, u.DBValue(changeDefData["ShowProjectCF"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(changeDefData["Active"]));
                d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(changeDefData["RejectEmailSubject"]));
                d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(changeDefData["ApproveEmailSubject"]));
                d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(changeDefData["SendForApprovalEmailSubject"]));
                d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, u.DBValue(changeDefData["ClientEmailSubject"]));
                d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(changeDefData["SendConfirmation"]));
                d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(changeDefData["UseDefaultNameAndEmail"]));
                d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, u.DBValue(changeDefData["ApproveStepSubject"]));
                d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, u.DBValue(changeDefData["SendPRTeamNotify"]));
                d.AddParameter("@SetDefaultSecurityGroups", SqlDbType.TinyInt, 1);
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);

                d.ExecNonQuery("sptChangeDefInsert");
            }
            catch (Exception z)
            {
                appendError(z.Message, "row");
                // Unlike the insert and update methods, an exception here ends the copy at once,
                // so none of the dependent rows below are attempted.
                return setResponse();
            }

            // The return value is read only when the insert did not throw, so it comes from the
            // insert call above.
            if (d.ReturnValue < 0)
            {
                // A negative return leaves ChangeKey unset and skips all copying of security,
                // steps and fields.
                if (d.ReturnValue == (-1))
                {
                    appendError("-1", "row");
                }
                if (d.ReturnValue == (-2))
                {
                    appendError("-2", "row");
                }
            }            
            else
            {
                // save_ChangeDefKey is the new definition's key; every copied child row below
                // points to it, while the reads still use copyChangeDefKey.
                int save_ChangeDefKey = Convert.ToInt32(d.GetParameterValue("@oIdentity"));
                data["ChangeKey"] = save_ChangeDefKey;


                // security 
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@Entity", "tChangeDef");
                // Assignments are read from the source key, and each one is written again under
                // the new key with the same group.
                d.AddParameter("@EntityKey", copyChangeDefKey);

                Array securityRows = u.getArrayFromDataTable(d.ExecuteDataTable("sptSecurityAccessGetAssigned"));
                foreach (ASObject securityRow in securityRows)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@Entity", "tChangeDef");
                    d.AddParameter("@EntityKey", save_ChangeDefKey);
                    d.AddParameter("@SecurityGroupKey", securityRow["SecurityGroupKey"]);
                    d.ExecNonQuery("sptSecurityAccessInsert");
                }

                // Approval Steps
                d.RemoveParameters(false);
                // The source key is bound as @copyChangeKey for the text query below.
                d.AddParameter("@copyChangeKey", copyChangeDefKey);
                string sql = "";
                sql += " SELECT *  ";
                // Action values 1, 2 and 3 map to 'Edit', 'Approve' and 'Notify'; any other value
                // gives NULL for ActionText.
                sql += " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText ";
                // FOR XML PATH('') joins ', First Last' for each assigned user in DisplayOrder,
                // and SUBSTRING from position 3 drops the leading comma and space, so ', F1 L1, F2
                // L2' becomes 'F1 L1, F2 L2'.
                sql += " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey  ";
                sql += " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users  ";
                // Only steps whose Entity is 'ChangeRequest' and whose EntityKey is the source
                // definition are selected, ordered by DisplayOrder, so the loop inserts the copies
                // in the same order.
                sql += " from tApprovalStepDef asd (nolock) WHERE Entity = 'ChangeRequest' and EntityKey = @copyChangeKey";
                sql += " Order By asd.DisplayOrder";

                Array rows = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, sql));
                foreach (ASObject row in rows)
                {   
                    // The source step key is kept because the step's approval and notify users are
                    // read only after the new step has been inserted.
                    object copyApprovalStepDefKey = row["ApprovalStepDefKey"];
                    
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                    // Entity is taken from the source row, so the copy keeps 'ChangeRequest',
                    // while EntityKey switches to the new definition.
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, row["Entity"]);
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(save_ChangeDefKey));
                    d.AddParameter("@Subject", row["Subject"]);
                    d.AddParameter("@Action", SqlDbType.SmallInt, 16, row["Action"]);
                    d.AddParameter("@Instructions", row["Instructions"]);
                    d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, row["EnableRouting"]);
                    d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, row["AllApprove"]);
                    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                    d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, row["DaysToApprove"]);
                    d.AddParameter("@ApprovalUsers", row["ApprovalUsers"]);
                    d.AddParameter("@NotifyUsers", row["NotifyUsers"]);
                    d.ExecNonQuery("sptApprovalStepDefInsert");
                    // If the step insert returns a negative value, that step's users are not
                    // copied; -1 records code "-4", and the loop moves on to the next step.
                    if (d.ReturnValue < 0)
                    {
                        if (d.ReturnValue == (-1))
                        {
                            appendError("-4", "row");
                        }
                    }
                    else
                    {
                        // The new step key, read from @oIdentity, links the copied users to the
                        // new step.
                        long save_ApprovalStepDefKey = Convert.ToInt64(d.GetParameterValue("@oIdentity"));


                        //approval users
                        d.RemoveParameters(false);
                        d.AddParameter("@CompanyKey", companyKey);
                        d.AddParameter("@ApprovalStepDefKey", copyApprovalStepDefKey);
                        Array usersApproval = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepUserDefGetList"));
                        // DisplayOrder is renumbered from 1 in list order instead of being copied,
                        // so source orders 2, 5 and 9 become 1, 2 and 3.
                        int decidedUPOrder = 1;

                        foreach (ASObject userApproval in usersApproval)
                        {
                            d.RemoveParameters(false);
                            d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(save_ApprovalStepDefKey));
                            d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(userApproval["AssignedUserKey"]));
                            d.AddParameter("@DisplayOrder", decidedUPOrder);
                            d.AddParameter("@Entity", u.OverrideBlank(userApproval["Entity"],"User"));                            
                            d.ExecNonQuery("sptApprovalStepUserDefInsert");

                            // The counter advances even when an insert fails, so a failed user
                            // leaves a gap in the numbering.
                            decidedUPOrder++;

                            if (d.ReturnValue < 0)
                            {
                                if (d.ReturnValue == (-1))
                                {
                                    appendError("-5", "row");
                                }
                            }
                        }

                        //notify users
                        d.RemoveParameters(false);
                        d.AddParameter("@CompanyKey", companyKey);
                        d.AddParameter("@ApprovalStepDefKey", copyApprovalStepDefKey);
                        Array usersNotify = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepNotifyDefGetList"));
                        // The counter restarts at 1, so notify users are numbered apart from
                        // approval users.
                        decidedUPOrder = 1;
                        foreach (ASObject userNotify in usersNotify)
                        {
                            d.RemoveParameters(false);
                            d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(save_ApprovalStepDefKey));
                            d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(userNotify["AssignedUserKey"]));
                            d.AddParameter("@DisplayOrder", decidedUPOrder);
                            d.AddParameter("@Entity", u.OverrideBlank(userNotify["Entity"], "User"));
                            d.ExecNonQuery("sptApprovalStepNotifyDefInsert");
                            decidedUPOrder++;
                            if (d.ReturnValue < 0)
                            {
                                if (d.ReturnValue == (-1))
                                {
                                    // Notify-user failures record the same code "-5" as
                                    // approval-user failures.
                                    appendError("-5", "row");
                                }
                            }
                        }   
                    }
                }


                // Fields -- copy the values and fieldset

                // get the values to copy
                d.RemoveParameters(false);
                // Fields are read from the source's old field set and linked to the new one; the
                // FieldDefKey values are reused, and only the tFieldSetField link rows are new.
                d.AddParameter("@FieldSetKey", oldFieldSetKey);
                Array fields = u.getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"));

                // copy the fieldsets
                foreach (ASObject field in fields)
                {
                    // sql is reset on every pass because it is built with +=, and on the first
                    // pass it still holds the approval-step query from above.
                    sql = "";

                    d.RemoveParameters(false);
                    d.AddParameter("@fieldSetKey", newFieldSetKey);
                    d.AddParameter("@fieldDefKey", field["FieldDefKey"]);
                    d.AddParameter("@displayOrder", field["DisplayOrder"]);

                    sql += "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (@fieldSetKey,@fieldDefKey,@displayOrder)";

                    // Each field becomes one tFieldSetField row with the new set key and the
                    // source's FieldDefKey and DisplayOrder; this runs even when some step or user
                    // copies recorded errors.
                    d.ExecNonQuery(CommandType.Text, sql, true);
                }
            }
                        
            // data["ChangeKey"] and any appended errors go back together, so a partial copy
            // returns its new key along with the errors it hit.
            return setResponse();
        }

        #endregion
    }
}
