/*
 * Loads, saves and prints a project's creative brief through stored procedures keyed by
 * ProjectKey. Each call starts with initRequest and returns the prepared response unchanged when
 * it fails. initBrief and print both read sptProjectCreativeBriefGet into data["brief"], and
 * initBrief also runs packageSetup when loaded("loaded") is false. updateBrief writes twelve
 * numbered pairs of subject and description, then logs the change as a project event.
 */
using System;
using System.Web;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Projects
{
    public class Brief : GALTEVIO.Framework.RemoteObjectHandler
    {
        public ASObject initBrief(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!loaded("loaded"))
                packageSetup(data);

            d.RemoveParameters();
            // ProjectKey is passed as received, without DBValue, unlike the text fields of the
            // brief.
            d.AddParameter("@ProjectKey", parms["ProjectKey"]);
            data["brief"] = d.ExecuteASObject("sptProjectCreativeBriefGet");

            return setResponse();
        }

        public ASObject updateBrief(ASObject request)
        {
            if (!initRequest(request))
                return response;

            d.RemoveParameters();
            d.AddParameter("@ProjectKey", parms["ProjectKey"]);
            // Subject and description pairs 1 to 12 map one to one onto procedure parameters, and
            // each value passes through DBValue.
            d.AddParameter("@Subject1", u.DBValue(parms["Subject1"]));
            d.AddParameter("@Description1", u.DBValue(parms["Description1"]));
            d.AddParameter("@Subject2", u.DBValue(parms["Subject2"]));
            d.AddParameter("@Description2", u.DBValue(parms["Description2"]));
            d.AddParameter("@Subject3", u.DBValue(parms["Subject3"]));
            d.AddParameter("@Description3", u.DBValue(parms["Description3"]));
            d.AddParameter("@Subject4", u.DBValue(parms["Subject4"]));
            d.AddParameter("@Description4", u.DBValue(parms["Description4"]));
            d.AddParameter("@Subject5", u.DBValue(parms["Subject5"]));
            d.AddParameter("@Description5", u.DBValue(parms["Description5"]));
            d.AddParameter("@Subject6", u.DBValue(parms["Subject6"]));
            d.AddParameter("@Description6", u.DBValue(parms["Description6"]));
            d.AddParameter("@Subject7", u.DBValue(parms["Subject7"]));
            d.AddParameter("@Description7", u.DBValue(parms["Description7"]));
            d.AddParameter("@Subject8", u.DBValue(parms["Subject8"]));
            d.AddParameter("@Description8", u.DBValue(parms["Description8"]));
            d.AddParameter("@Subject9", u.DBValue(parms["Subject9"]));
            d.AddParameter("@Description9", u.DBValue(parms["Description9"]));
            d.AddParameter("@Subject10", u.DBValue(parms["Subject10"]));
            d.AddParameter("@Description10", u.DBValue(parms["Description10"]));
            d.AddParameter("@Subject11", u.DBValue(parms["Subject11"]));
            d.AddParameter("@Description11", u.DBValue(parms["Description11"]));
            d.AddParameter("@Subject12", u.DBValue(parms["Subject12"]));
            d.AddParameter("@Description12", u.DBValue(parms["Description12"]));
            d.ExecNonQuery("sptProjectCreativeBriefUpdate");

            // The event is logged after the update, with ProjectKey used as both entity key and
            // reference key. Convert.ToInt64 throws on text that is not numeric, and at that point
            // the brief has already been saved.
            f.LogEvent(userKey, "Project", Convert.ToInt64(parms["ProjectKey"]), "Update", Convert.ToInt64(parms["ProjectKey"]), "Creative Brief Updated", Convert.ToString(parms["ProjectNumber"]));

            return setResponse();
        }

        public ASObject print(ASObject request)
        {
            if (!initRequest(request))
                return response;

            d.RemoveParameters();
            d.AddParameter("@ProjectKey", parms["ProjectKey"]);
            // This returns the same brief data as initBrief but skips the package setup.
            data["brief"] = d.ExecuteASObject("sptProjectCreativeBriefGet");

            return setResponse();
        }
    }
}
