/*
 * Serves marketing groups and their members through the GET, POST and DELETE handlers inherited
 * from APIBase, writing results into data and problems through appendError or errors. GET splits
 * path on '/' and uses the fifth segment and the last segment to choose between recent members,
 * the members of a named group, or the full group list; each result table is turned into row
 * objects and passed through blankKeyParity before it is stored. POST reads the "array" entry of
 * parms, rejects batches that are empty or longer than 100 items, then either adds users to groups
 * or creates groups, reporting success or error per item. DELETE works only when the
 * AllowAPIDeletes setting allows it, and unselects one user from a named group. Every
 * stored-procedure call starts with d.RemoveParameters() followed by its own AddParameter calls,
 * and r is created on first use and then reused by removeSelected and addMember.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using GALTEVIO.Framework;
using System.Data;

namespace WJAPI.API
{
    /// <summary>
    /// Endpoint class for marketing groups; one instance handles one request path.
    /// </summary>
    public class Groups : APIBase
    {
        /// <summary>
        /// The path kept here is split again by getHandler and postHandler, so its segment
        /// positions decide which branch runs.
        /// </summary>
        public Groups(string path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            
            // For "/api/x/groups/member" the split gives five parts, the first being empty, so
            // parts[4] is "member" and so is the last part, which sends the request to the
            // group-name lookup rather than to "recent".
            string[] parts = u.OverrideBlank(path).Split('/');
            DataTable dt = new DataTable();

            // Paths with four or fewer segments never reach the member branches and always return
            // the group list.
            if (parts.Length > 4)
            {
                switch (parts[4].ToLower())
                {
                    case "member":
                        // Only the final segment matters here: "recent" returns recent members for
                        // the company, and anything else, including "member" itself, looks up one
                        // group by the groupName query value.
                        switch (parts[parts.Length - 1].ToLower())
                        {
                            case "recent":
                                d.RemoveParameters();
                                d.AddParameter("@CompanyKey", companyKey);
                                dt = d.ExecuteDataTable("spApiMarketingListListGetRecent");

                                ArrayList retArray = new ArrayList();
                                // The converted rows are wrapped in a one-element ArrayList, so
                                // "members" holds an array whose single entry is the row list.
                                retArray.Add(blankKeyParity(dt, getArrayListFromDataTable(dt)));
                                data.Add("members", retArray);
                                break;

                            default:
                                try
                                {

                                    // Without a query string or with an empty groupName, no
                                    // "members" entry is written and no error is appended.
                                    if (request.QueryString.HasKeys())
                                    {

                                        if (request.QueryString["groupName"] != null)
                                        {

                                            if (request.QueryString["groupName"].Length > 0)
                                            {

                                                long marketingListKey = 0;

                                                d.RemoveParameters();
                                                d.AddParameter("@CompanyKey", companyKey);
                                                d.AddParameter("@ListName", request.QueryString["groupName"]);

                                                DataRow dri = d.ExecuteDataRow("sptMarketingListGetByName");

                                                // When no group matches the name, marketingListKey
                                                // stays 0 and the member query below still runs with
                                                // that 0.
                                                if (d.Populated)
                                                {
                                                    marketingListKey = Convert.ToInt64(dri["MarketingListKey"]);
                                                }

                                                d.RemoveParameters();
                                                d.AddParameter("@CompanyKey", companyKey);
                                                d.AddParameter("@MarketingListKey", u.OverrideBlank(marketingListKey));
                                                dt = d.ExecuteDataTable("sptMarketingListListGetGroups");

                                                ArrayList retArray2 = new ArrayList();
                                                retArray2.Add(blankKeyParity(dt, getArrayListFromDataTable(dt)));
                                                data.Add("members", retArray2);
                                            }
                                        }
                                    }


                                }
                                catch (Exception e)
                                {
                                    appendError("Unknown error: " + e.Message);
                                }
                                break;
                        }
                        break;

                    default:
                        // Any other fifth segment falls back to the group list, written to data by
                        // getListOfGroups.
                        dt = getListOfGroups();
                        break;
                }
            }
            else
            {
                dt = getListOfGroups();

            }
        }


        /// <summary>
        /// Writes the company's groups to data under "marketingGroups", wrapped in a one-element
        /// array like the member results, and returns the raw table.
        /// </summary>
        private DataTable getListOfGroups()
        {
            // Get marketing list (user must have access)
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);

            DataTable dt = d.ExecuteDataTable("sptMarketingListGetList");

            ArrayList retArray = new ArrayList();
            retArray.Add(blankKeyParity(dt, getArrayListFromDataTable(dt)));
            data.Add("marketingGroups", retArray);

            return dt;

        }

        /// <summary>
        /// Blanks zero-valued key columns in the row objects. Row i of rows is paired with
        /// dt.Rows[i], so rows must be in the table's order; the loop stops at the shorter of the
        /// two counts, and a null table returns rows untouched.
        /// </summary>
        private ArrayList blankKeyParity(DataTable dt, ArrayList rows)
        {
            if (dt == null)
            {
                return rows;
            }

            

            // For any key returned with value of 0, return empty string
            // to improve client parsing
            for (int i = 0; i < rows.Count && i < dt.Rows.Count; i++)
            {
                ASObject row = (ASObject)rows[i];

                foreach (DataColumn column in dt.Columns)
                {
                    // Column names are lower-cased only for the suffix and exclusion checks; the
                    // original name is still used to build the camel-case key and to read the
                    // cell.
                    string colName = column.ColumnName.ToLower();

                    // Only override columns with names that end in 'key', as per specs
                    if (!colName.EndsWith("key"))
                    { continue; }

                    // Time and transaction keys are left as they are
                    if (colName == "time_key" || colName == "timekey" || colName == "transaction_key" || colName == "transactionkey")
                    { continue; }

                    // Check array for name's camel-equivalent.  If exists and value is 0, blank it.
                    string key = APIBase.toCamelCase(column.ColumnName);
                    // The cell is read from the table, not from the row object, so a column such
                    // as "MarketingListKey" holding 0 makes its camel-case entry in the row an
                    // empty string, while a row without that entry is left as it is.
                    if (row.ContainsKey(key) && u.OverrideBlank(dt.Rows[i][column.ColumnName], 0) == 0)
                    {
                        row[key] = "";
                    }

                }
            }

            return rows;

        }

        public override void postHandler()
        {
			// Logs the HTTP method before the batch is validated.
			log("Inside post handler", context.Request.HttpMethod);

            ASObject err = new ASObject();

            // If too many items were sent, indicate so and return 429
            if (System.Convert.ToBoolean(((dynamic)((Hashtable)parms)["array"]).Length > 100))
            {
                // A batch of 101 items stops here with status TOO_MANY_REQUESTS; exactly 100
                // passes.
                err.Clear();
                err.Add("error", this.responseErrors(System.Convert.ToInt32("-500"), "marketingList"));
                this.appendError(err);
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // If send list is empty, set 400
            if (System.Convert.ToBoolean(((dynamic)((Hashtable)parms)["array"]).Length == 0))
            {
                // An empty array stops here with BAD_REQUEST, before any routing.
                err.Clear();
                err.Add("error", this.responseErrors(System.Convert.ToInt32("-501"), "marketingList"));
                this.appendError(err);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                return;
            }
			
			// A path ending in "member" adds users to groups; every other ending creates groups.
			// Both helpers reuse err, clearing it before each error they write.
			string[] parts = u.OverrideBlank(path).Split('/');
			switch (parts[parts.Length - 1].ToLower())
			{
				case "member":
				
					this.addMember(err);
					
					break;
					
				default:
				
					this.addGroup(err);
					
					break;
			}
        }

        public override void putHandler()
        {
            
		}

        public override void deleteHandler()
        {
            // Unless the AllowAPIDeletes app setting converts to true, with false as the fallback,
            // the request is answered by responseInvalid and nothing is looked up.
            Boolean allowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!allowDeletes)
            {
                responseInvalid();
                return;
            }
            ASObject resp = new ASObject();

            try
            {
                if (request.QueryString.HasKeys())
                {

                    if (request.QueryString["marketingList"] != null)
                    {

                        if (request.QueryString["marketingList"].Length > 0)
                        {

                            DataRow dr;

                            long userkey1 = 0;
                            long marketingkey = 0;

                            // Try to find the group
                            d.RemoveParameters();
                            d.AddParameter("CompanyKey", companyKey);
                            d.AddParameter("ListName", request.QueryString["marketingList"]);

                            dr = d.ExecuteDataRow("sptMarketingListGetByName");
                            // If no group has the given name, marketingkey stays 0; likewise
                            // userkey1 stays 0 when no row comes back for the email.
                            if (d.Populated)
                            {
                                marketingkey = Convert.ToInt64(dr["MarketingListKey"]);
                            }

                            dr = null;

                            // Try to find the user's key
                            dr = dw.GetUserRowByEmail(companyKey, request.QueryString["email"]);

                            if (dr != null)
                            {
                                userkey1 = Convert.ToInt64(dr["UserKey"]);
                            }

                            // If group and user exist, remove the member from the group
                            this.removeSelected(marketingkey, userkey1);

                            resp.Add("message", "Address Deleted.");

                            appendSuccess(resp);
                        }
                        else
                        {
                            // Unlike other paths, a missing or empty marketingList only adds the
                            // code "-504" to errors instead of calling appendError.
                            errors.Add("-504");  // No marketing list specified
                        }
                    }
                    else
                    {
                        errors.Add("-504");  // No marketing list specified
                    }
                }
                else
                {
                    errors.Add("-504");  // No marketing list specified

                }
            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }
            finally
            {
            }
        }
		
		private void removeSelected(long groupKey, long memberUserKey)
		{
			
			if (r == null) {
				r = new Rights(this.userKey, this.companyKey, true);
			}
			
			if (!r.checkAccess(companyKey, "tMarketingList", groupKey,  "useMarketingLists", true, false, r.ClientLogin))
			{
				return;
			}
			
            d.RemoveParameters();
            d.AddParameter("@MarketingListKey", groupKey);
            d.AddParameter("@Entity", "tUser");
            d.AddParameter("@EntityKey", memberUserKey);
            d.AddParameter("@Selected", 0);
            d.AddParameter("@UserKey", userKey);
            d.ExecNonQuery("sptMarketingListListUpdate");
		}
		
		/// <summary>
		/// Adds each item's user to its group. Every failed check appends an error and moves on to
		/// the next item, so one bad item does not stop the batch, but an exception ends the rest
		/// of the loop through the outer catch.
		/// </summary>
		private void addMember(ASObject resp)
		{
			try
			{
			
				foreach (ASObject a in (ArrayList)parms["array"])
				{
					// Check we have at least a group key or name; return error if we don't
					if (u.OverrideBlank(a["groupKey"]).Length == 0 && u.OverrideBlank(a["groupName"]).Length == 0)
					{
						resp.Clear();
						resp.Add("error", this.responseErrors(System.Convert.ToInt32("-502"), "marketingList"));
						this.appendError(resp);
						continue;
					}
					
					// Check we have an email; return error if we don't
					if (u.OverrideBlank(a["email"]).Length == 0)
					{
						resp.Clear();
						resp.Add("error", this.responseErrors(System.Convert.ToInt32("-502"), "marketingList"));
						this.appendError(resp);
						continue;
					}
					
					
					DataRow dr;
					
					// If group name has value, get group Key from it
					if(u.OverrideBlank(a["groupName"]).Length > 0)
					{
						d.RemoveParameters();
						d.AddParameter("CompanyKey", companyKey);
						d.AddParameter("ListName", a["groupName"]);
	
						dr = d.ExecuteDataRow("sptMarketingListGetByName");
						if (!d.Populated)
						{
							ASObject errObj = new ASObject();
							errObj.Add("error", "The marketing group could not be found.");
							appendError(errObj);
							continue;
						}
						a["groupKey"] = Encrypt(Convert.ToString(dr["MarketingListKey"]));
					}
					
					// userKey2 is the member being added; this.userKey is the caller and is passed
					// separately as @UserKey.
					long userKey2 = 0;
					
					// Get the companyUser's key (or ad-hoc user's key) for address
					d.RemoveParameters();
					d.AddParameter("CompanyKey", companyKey);
					d.AddParameter("Email", a["email"]);
					dr = d.ExecuteDataRow("sptUserGetByEmail");   // Returns tUser.* plus ClientLogin

					if (d.Populated)
					{
						// Is the email associated with a user?
						userKey2 = Convert.ToInt64(dr["UserKey"]);
					}
					else
					{
						ASObject errObj = new ASObject();
						errObj.Add("error", "No user was found for the email address.");
						appendError(errObj);
						continue;
					}
					


					if (r == null) {
						r = new Rights(this.userKey, this.companyKey, true);
					}
					
					// A sent groupKey must be in encrypted form, since it is decrypted here
					// without a separate check.
					if (!r.checkAccess(companyKey, "tMarketingList", Convert.ToInt64(Decrypt(Convert.ToString(a["groupKey"]))), "useMarketingLists", true, false, r.ClientLogin))
					{
						ASObject errObj = new ASObject();
						errObj.Add("error", "Access to the marketing group was denied.");
						appendError(errObj);
						continue;
					}

					// Add the member to the group

					d.RemoveParameters();
					d.AddParameter("@MarketingListKey", Decrypt(Convert.ToString(a["groupKey"])));
					d.AddParameter("@Entity", "tUser");
					d.AddParameter("@EntityKey", userKey2);
					d.AddParameter("@Selected", 1);
					d.AddParameter("@UserKey", this.userKey);
					d.ExecNonQuery("sptMarketingListListUpdate");

					
					// The success entry echoes the whole item, including a groupKey rewritten from
					// groupName.
					ASObject retObj = new ASObject();
					retObj.Add("data", a);
					appendSuccess(retObj);

				}
				
			}
			catch (Exception e) 
			{
				ASObject retObj = new ASObject();
				retObj.Add("error", e.Message);
				appendError(retObj);
			}
		}
		
		
		/// <summary>
		/// Creates one group per item that has a listName. This helper has no try block of its own,
		/// so an exception leaves postHandler directly.
		/// </summary>
		private void addGroup(ASObject resp)
		{
			foreach (ASObject a in (ArrayList)parms["array"])
			{
								
				// Check listName field
				if (u.OverrideBlank(a["listName"]).Length == 0)
				{
					resp.Clear();
					resp.Add("error", this.responseErrors(System.Convert.ToInt32("-502"), "marketingList"));
					this.appendError(resp);
					continue;
				}

				// resp serves only as the error container, so it is cleared on every item before
				// the procedure call.
				resp.Clear();

				d.RemoveParameters();
				// The key is sent as 0 and d.ReturnValue is then read as the group's key; only a
				// positive value counts as success and is returned in encrypted form.
				d.AddParameter("@MarketingListKey", 0L);
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@ListName", a["listName"]);
				d.AddParameter("@ListID", DBNull.Value);
				d.AddParameter("@ColumnDef", DBNull.Value);
				d.ExecNonQuery("sptMarketingListUpdate");

				long marketingListKey = d.ReturnValue;

				if (marketingListKey > 0)
				{
					ASObject retObj = new ASObject();
					retObj.Add("marketingListKey", Encrypt(Convert.ToString(marketingListKey)));
					retObj.Add("data", a);
					appendSuccess(retObj);
				}
				else
				{
					ASObject retObj = new ASObject();
					retObj.Add("error", "The marketing group could not be created.");
					appendError(retObj);
				}
				
			}
			
			
		}
    }
}
