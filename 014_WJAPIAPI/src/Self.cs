/*
 * Answers GET requests for the caller's own record. getHandler passes the inherited userKey to
 * dw.GetUserRow, turns the row into an ASObject with u.getASObjectFromDataRow, and stores a
 * reshaped copy under "self" in the shared data Hashtable. generateEmployeeResponse renames source
 * columns to camelCase keys, encrypts the user key and turns Active into "Yes" or "No". An
 * exception during the lookup becomes a 500 error, and POST, PUT and DELETE all answer through
 * responseInvalid.
 */
using System;
using System.Collections;
using System.Web;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.CommonFunctions;
using Encoding = System.Text.Encoding;

namespace WJAPI.API
{
    public class Self : APIBase
    {
        public Self(string path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            RemoteObjectRequest rr = new RemoteObjectRequest(companyKey, userKey);

            try
            {
                ASObject aSelf;
                // Hashtable.Add throws if data already holds a "self" entry, so the catch below
                // would report that as a 500 error.
                DataRow dr = this.dw.GetUserRow(userKey);
                aSelf = u.getASObjectFromDataRow(dr, false);
                ((Hashtable)data).Add("self", generateEmployeeResponse(aSelf));
            }
            catch (Exception ex)
            {
                // A failure here leaves data without a "self" entry, so the reply carries only the
                // appended error.
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// This resource is read-only; POST, PUT and DELETE each go straight to responseInvalid and
        /// change no data.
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

        /// <summary>
        /// Builds a new ASObject keyed by the response names rather than the source column names,
        /// so renaming a column means changing only the lookup key on its line. Active is read with
        /// 0 as the second argument to OverrideBlank; for example a stored 1 gives "Yes" and a
        /// stored 0 gives "No".
        /// </summary>
        private ASObject generateEmployeeResponse(ASObject Employee)
        {
            ASObject ouResponse = new ASObject();

            ((Hashtable)ouResponse).Add("employeeKey", Encrypt(Convert.ToString(((Hashtable)Employee)["UserKey"])));
            ((Hashtable)ouResponse).Add("firstName", u.OverrideBlank(((Hashtable)Employee)["FirstName"]));
            ((Hashtable)ouResponse).Add("lastName", u.OverrideBlank(((Hashtable)Employee)["LastName"]));
            ((Hashtable)ouResponse).Add("employeeFullName", u.OverrideBlank(((Hashtable)Employee)["EmployeeFullName"]));
            ((Hashtable)ouResponse).Add("title", u.OverrideBlank(((Hashtable)Employee)["Title"]));
            ((Hashtable)ouResponse).Add("phone", u.OverrideBlank(((Hashtable)Employee)["Phone1"]));
            ((Hashtable)ouResponse).Add("cell", u.OverrideBlank(((Hashtable)Employee)["Cell"]));
            ((Hashtable)ouResponse).Add("fax", u.OverrideBlank(((Hashtable)Employee)["Fax"]));
            ((Hashtable)ouResponse).Add("email", u.OverrideBlank(((Hashtable)Employee)["Email"]));
            ((Hashtable)ouResponse).Add("active", Convert.ToInt32(u.OverrideBlank(((Hashtable)Employee)["Active"], 0)) == 0 ? "No" : "Yes");
            ((Hashtable)ouResponse).Add("systemID", u.OverrideBlank(((Hashtable)Employee)["SystemID"]));
            ((Hashtable)ouResponse).Add("defaultServiceCode", u.OverrideBlank(((Hashtable)Employee)["ServiceCode"]));
            ((Hashtable)ouResponse).Add("birthday", u.OverrideBlank(((Hashtable)Employee)["Birthday"]));
            ((Hashtable)ouResponse).Add("inOutStatus", u.OverrideBlank(((Hashtable)Employee)["InOutStatus"]));

            return ouResponse;
        }
    }
}
