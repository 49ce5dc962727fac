// Contact-manager addresses: the C# module the WJAPI Address endpoint calls (ported from WJAPP.Modules.CM.Address, which 014 cannot reach).
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.CM
{
    /// <summary>
    /// Each handler starts with initRequest, which on failure leaves response ready to return at
    /// once, and ends with setResponse, which builds the reply from data and any appended errors.
    /// </summary>
    public class Address : RemoteObjectHandler
    {
        public ASObject getAddress(ASObject request)
        {
            if (!initRequest(request, true))
                return response;

            packageSetup(data, "", "useContacts,addContacts,viewOtherContacts", "", "", "");
            DBSession sess = new DBSession();
            // A blank or missing addressKey becomes 0, the key used when no address exists yet.
            long addressKey = u.OverrideBlank(parms["addressKey"], 0L);
            bool allowEdits = true;
            string entity;
            long entityKey;

            // Get address record
            d.RemoveParameters();
            d.AddParameter("@AddressKey", addressKey);
            dt = d.ExecuteDataTable("sptAddressGet");
            // A found address takes its entity from the row, and a blank Entity counts as Company;
            // only Company addresses need the editOtherCompanies right, so any other entity keeps
            // allowEdits true.
            if (d.Populated)
            {
                if (u.OverrideBlank(dt.Rows[0]["Entity"], "Company") == "Company")
                {
                    sess.LoadUser(userKey);
                    allowEdits = sess.Right("editOtherCompanies");
                }
                entity = u.OverrideBlank(dt.Rows[0]["Entity"], "Company");
                entityKey = u.OverrideBlank(dt.Rows[0]["EntityKey"], 0L, "");
            }
            else
            {
                // With no address row, the entity comes from the request's contact table; a
                // missing contact gives Company and key 0 through the null-conditional lookups.
                Hashtable contact = parms["contact"] as Hashtable;
                entity = u.OverrideBlank(contact?["entity"], "Company");
                entityKey = u.OverrideBlank(contact?["entityKey"], 0L, "");
            }

            data.Add("editAllowed", allowEdits);
            // The address table must be added before dt is reused by the user query below, which
            // would overwrite it.
            addTable(dt, "address");
            // For user addresses, the reply lists only the address types the user has not yet
            // linked.
            if (entity == "tUser" || entity == "User")
            {
                // Remove address types that have already been assigned
                Hashtable types = new Hashtable { { "home", "Home" }, { "office", "Personal Work" }, { "other", "Other" } };
                d.RemoveParameters();
                d.AddParameter("@EntityKey", entityKey);
                dt = d.ExecuteDataTable(CommandType.Text, "SELECT a.*, u.AddressKey As PWKey, u.HomeAddressKey, u.OtherAddressKey FROM tAddress a (nolock) INNER JOIN tUser u (nolock) ON a.EntityKey = u.UserKey WHERE a.Entity = 'tUser' AND a.EntityKey = @EntityKey");
                if (d.Populated)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        // AddressKey defaults to -1 while the user key columns default to 0, so a
                        // blank AddressKey never matches a blank user column; for example, row key
                        // 7 with HomeAddressKey 7 drops "home".
                        long key = u.OverrideBlank(dr["AddressKey"], -1L);
                        // The else-if chain stops at the first match, so each address removes at
                        // most one type.
                        if (key == u.OverrideBlank(dr["HomeAddressKey"], 0L)) types.Remove("home");
                        else if (key == u.OverrideBlank(dr["PWKey"], 0L)) types.Remove("office");
                        else if (key == u.OverrideBlank(dr["OtherAddressKey"], 0L)) types.Remove("other");
                    }
                }
                data.Add("types", types);
            }
            return setResponse();
        }

        public ASObject deleteData(ASObject request)
        {
            if (!initRequest(request, true))
                return response;

            long addressKey = u.OverrideBlank(parms["addressKey"], 0L);
            try
            {
                d.RemoveParameters();
                d.AddParameter("@AddressKey", SqlDbType.Int, 16, addressKey);
                d.ExecNonQuery("sptAddressDelete");
            }
            catch (System.Exception)
            {
                // Any failure of the delete is reported as error "-2" on "row", and a response is
                // still returned.
                appendError("-2", "row");
            }
            return setResponse();
        }
    }
}
