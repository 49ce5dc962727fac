/*
 * Serves GET requests for users. With a query string it looks up one user by id, encrypted key or
 * email, in that order of precedence, and replaces data with that user's selected columns wrapped
 * as a one-element "user" array. Without a query string it lists active staff through
 * Lookup.contact and adds their key, ID and name under "user". Problems are reported either as
 * short numeric codes added to errors or, for exceptions, as a 500 error through appendError.
 * POST, PUT and DELETE have empty bodies.
 */
using com.TheSilentGroup.Fluorine;
using Encoding = System.Text.Encoding;
using System;
using System.Collections;
using System.Linq;
using System.Web;
using System.Data;
using GALTEVIO.Framework;
using GALTEVIO.Framework.CommonFunctions;
using System.Text;

namespace WJAPI.API
{
    public class Users : APIBase
    {
        public Users(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Selects which lookup the string overload of userGet runs before resolving to a numeric
        /// key.
        /// </summary>
        public enum GetByType
        {
            id,
            email
        };

        /// <summary>
        /// Only the first of id, key or email present in the query string is used; a query string
        /// with other keys but none of these leaves data and errors unchanged.
        /// </summary>
        public override void getHandler()
        {
            string id = string.Empty;
            long key = 0;
            string email = "";
            ASObject userItem = null;
            ASObject userArrayStr = null; 
            ArrayList userArray = null;

            try 
            {
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["id"] != null)
                    {
                        if (request.QueryString["id"].Length > 0)
                        {
                            id = request.QueryString["id"].ToString();
                            data = userGet(id, GetByType.id);
                        }
                        else
                        {
                            // Each empty parameter value gets its own code: "-1" for id, "-2" for
                            // key, "-6" for email.
                            errors.Add("-1");
                        }
                    } 
                    else if (request.QueryString["key"] != null)
                    {
                        if (request.QueryString["key"].Length > 0)
                        {
                            // A key that does not decrypt to a whole number makes Convert.ToInt64
                            // throw, which the outer catch turns into a 500 error.
                            key = Convert.ToInt64(Decrypt(request.QueryString["key"]));
                            data = userGet(key);
                        }
                        else
                        {
                            errors.Add("-2");
                        }
                    }
                    else if (request.QueryString["email"] != null)
                    {
                        if (request.QueryString["email"].Length > 0)
                        {
                            email = request.QueryString["email"];
                            data = userGet(email, GetByType.email);
                        }
                        else
                        {
                            errors.Add("-6");
                        }
                    }
                }

                else
                {

                    // The listing asks for staff only and for active records only.
                    Lookup funcLookup = new Lookup();
                    RemoteObjectRequest r = new RemoteObjectRequest(companyKey, userKey);

                    r.clearParams();
                    r.addParam("searchMode", "staff");
                    r.addParam("activeOnly", true);

                    DataTable dataset;
                    ASObject dObj = funcLookup.contact(r);
                    // The table sits two Hashtables deep in the result, under "data" then "table";
                    // a missing "data" entry throws on the cast and ends in the catch block.
                    dataset = (DataTable)((Hashtable)(ASObject)((Hashtable)dObj)["data"])["table"];

                    if (dataset != null)
                    {
                        if (dataset.Rows.Count > 0)
                        {
                            userArray = new ArrayList();

                            // Each row becomes one entry with an encrypted UserKey (0 when null)
                            // and trimmed UserID and UserName; a DBNull field converts to an empty
                            // string before trimming.
                            foreach (DataRow dr in dataset.Rows)
                            {
                                userArrayStr = new ASObject();
                                userItem = new ASObject();
                                ((Hashtable)userArrayStr).Add("UserKey", Encrypt(u.OverrideNull(dr["UserKey"], 0).ToString()));
                                ((Hashtable)userArrayStr).Add("UserID", u.OverrideNull(dr["UserID"].ToString().Trim()));
                                ((Hashtable)userArrayStr).Add("UserName", u.OverrideNull(dr["UserName"].ToString().Trim()));
                                userArray.Add(userArrayStr);
                            }

                            ((Hashtable)data).Add("user", userArray.ToArray());
                        } 
                        else
                        {
                            // "-3" means the table exists but is empty, "-4" that no table came
                            // back.
                            errors.Add("-3");
                        }
                    }
                    else
                    {
                        errors.Add("-4");
                    }
                }
            }

            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
            }
            finally { }
        }

        /// <summary>
        /// Resolves an id or email to a user key, then reuses the key overload. It returns an empty
        /// ASObject on failure and a null if the key lookup finds no row.
        /// </summary>
        private ASObject userGet(string value, GetByType type = GetByType.id)
        {
            long key = 0;
            ASObject searchData = new ASObject();
            try
            {
                switch (type)
                {
                    case GetByType.id:
                        key = dw.validUserID(companyKey, value);
                        break;
                    case GetByType.email:
                        DataRow toReturn = this.dw.GetUserRowByEmail(companyKey, value);
                        // If no row matches the email, indexing a null row throws and the catch
                        // reports a 500 error instead of "-5".
                        key = Convert.ToInt64(toReturn["UserKey"]);
                        break;

                }

                // Only a positive key counts as found; zero or a negative result from validUserID
                // adds "-5".
                if (key > 0)
                {
                    searchData = userGet(key);
                }
                else
                {
                    errors.Add("-5");
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
            }
            finally { }

            return searchData;
        }

        /// <summary>
        /// Returns null when no row exists for the key, otherwise an object whose "user" entry is
        /// an array holding a single user, the same shape the listing branch uses.
        /// </summary>
        private ASObject userGet(long lUserKey)
        {
            DataRow dr;
            ASObject channelUser = null;
            ASObject userArrayStr = null;
            ArrayList channelUserArray = null; 
          
            try
            {
                dr = this.dw.GetUserRow(lUserKey);

                if (dr != null)
                {
                    channelUser = new ASObject();
                    userArrayStr = new ASObject();
                    channelUserArray = new ArrayList();

                    // Only five columns are copied, keyed by their column names; UserKey is
                    // encrypted with 0 standing in for null, and any other column in the row is
                    // ignored.
                    foreach (DataColumn d in dr.Table.Columns)
                    {
                        switch (d.ToString())
                        {
                            case "UserKey":
                                ((Hashtable)channelUser).Add(d.ToString(), Encrypt(Convert.ToString(u.OverrideNull(dr[d], 0))));
                                break;

                            case "UserID":
                                ((Hashtable)channelUser).Add(d.ToString(), u.OverrideNull(dr[d]));
                                break;

                            case "FirstName":
                                ((Hashtable)channelUser).Add(d.ToString(), u.OverrideNull(dr[d]));
                                break;

                            case "MiddleName":
                                ((Hashtable)channelUser).Add(d.ToString(), u.OverrideNull(dr[d]));
                                break;

                            case "LastName":
                                ((Hashtable)channelUser).Add(d.ToString(), u.OverrideNull(dr[d]));
                                break;
                        }
                    }

                    // Wrapping the single user in an array lets callers read "user" the same way
                    // for one result as for the full list.
                    channelUserArray.Add(channelUser);
                    ((Hashtable)userArrayStr).Add("user", channelUserArray.ToArray());
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
            }

            return userArrayStr;
        }

        /// <summary>
        /// Unlike Self, these overrides have empty bodies, so POST, PUT and DELETE leave data and
        /// errors untouched.
        /// </summary>
        public override void postHandler()
        {

        }

        public override void putHandler()
        {

        }

        public override void deleteHandler()
        {

        }

    }
}
