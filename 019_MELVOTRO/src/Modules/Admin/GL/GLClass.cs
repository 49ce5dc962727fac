/*
 * Serves remote requests for GL classes. getData fetches one class by key, and loadClasses lists
 * the current company's classes. updateClass hands the posted "lines" to a DataManager, which
 * calls updateClassLine for saved rows and deleteClassLine for removed rows. Every public method
 * first runs initRequest and a rights check, then clears the shared command object d before adding
 * stored-procedure parameters. prepImport and validateData supply the IValidation checks for
 * imported rows.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.GL
{
    public class GLClass : RemoteObjectHandler, IValidation
    {
        #region get

        //get
        public ASObject getData(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("tClass", Convert.ToInt64(parms["ClassKey"]), "adminsetup_GLSettings"))
            {
                return setResponseAccessDenied();
            }

            // d is shared by every call in this handler, so parameters left from an earlier
            // command are cleared before new ones are added.
            d.RemoveParameters(false);

            d.AddParameter("@ClassKey", u.OverrideBlank(parms["ClassKey"], 0, ""), 0, 0);
            DataTable dt = d.ExecuteDataTable("sptClassGet");
            addTable(dt, "table");

            return setResponse();
        }

        //loads
        public ASObject loadClasses(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!checkAccess("", 0, "adminsetup_GLSettings"))
            {
                return setResponseAccessDenied();
            }

            //init
            if (!loaded("loaded"))
            {
                string initOptions = "adminsetup_GLSettings";
                string initPrefs = "UseBillingTitles";

                packageSetup(data, "", initOptions, initPrefs, "", "");
            }

            d.RemoveParameters(false);

            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            addTable(d.ExecuteDataTable("sptClassGetList"), "list");

            return setResponse();
        }
        #endregion

        //update

        public ASObject updateClass(ASObject request)
        {
            if (!initRequest(request)) return response;

            //check rights
            if (!hasRight("adminsetup_GLSettings"))
            {
                return setResponseAccessDenied();
            }

            //set up datamanager
            DataManager dm = new DataManager((ASObject)parms["lines"]);
            // updateDM takes this delegate by ref along with separate update and delete handlers,
            // and whatever it returns is sent back to the client as keyMap.
            DataManager.UpdateMethodCall method = updateClassLine;
            response["keyMap"] = updateDM(dm, "lines", "ClassKey", ref method, updateClassLine, deleteClassLine);

            //set up response

            return setResponse();
        }

        private long updateClassLine(ASObject item)
        {
            d.RemoveParameters(false);

            // A blank ClassKey goes through OverrideBlank with 0 as its fallback rather than being
            // sent empty.
            d.AddParameter("@ClassKey", u.OverrideBlank(item["ClassKey"], 0, ""), 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@ClassID", item["ClassID"], 0, 0);
            d.AddParameter("@ClassName", item["ClassName"], 0, 0);
            d.AddParameter("@Description", u.DBValue(item["Description"]), 0, 0);
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0, ""), 0, 0);
            // Office and department keys go through OverrideBlank with a 0 fallback, and the
            // result is then passed to u.DBValue with 0 as its second argument.
            d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(item["OfficeKey"], 0, ""), 0), 0, 0);
            d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(item["DepartmentKey"], 0, ""), 0), 0, 0);

            d.ExecNonQuery("sptClassUpdate");

            // A negative return code is recorded as a row error tied to the incoming ClassKey. The
            // code is still written to response and data below, so a failed row reports the
            // negative value as its key.
            if (d.ReturnValue < 0)
            {
                appendError(d.ReturnValue.ToString(), "row", Convert.ToString(item["ClassKey"]), "adminClass");
            }

            // Each row overwrites these entries, so after a batch only the last row's return value
            // remains.
            response["ClassKey"] = d.ReturnValue;
            data["ClassKey"] = d.ReturnValue;

            return d.ReturnValue;
        }

        private void deleteClassLine(ASObject item)
        {
            d.RemoveParameters(false);
            d.AddParameter("@ClassKey", item["ClassKey"], 0, 0);
            d.ExecNonQuery("sptClassDelete");

            if (d.ReturnValue < 0)
            {
                appendError(d.ReturnValue.ToString(), "row", Convert.ToString(item["ClassKey"]), "adminClass");
            }
        }

        public Boolean prepImport(ref Validation validation)
        {
            Functions f = new Functions();

            // Validation errors accumulate on the row, so any failed length, key or boolean check
            // makes the method return false.
            validation.validLength("ClassID", 50);
            validation.validLength("ClassName", 200);
            validation.validLength("Description", 1000);
            validation.setEntityKey("DepartmentKey", f.ValidDepartment(validation.companyKey, validation.getFieldValue("DepartmentKey"), -1), false);
            validation.setEntityKey("OfficeKey", f.ValidOffice(validation.companyKey, validation.getFieldValue("OfficeKey"), -1), false);
            validation.validBoolean("Active");
            return !(validation.rowErrorsExist);

        }

        public Boolean validateData(ref Validation validation)
        {
            validation.required("ClassID");
            validation.required("ClassName");
            return !(validation.rowErrorsExist);
        }



    }
}
